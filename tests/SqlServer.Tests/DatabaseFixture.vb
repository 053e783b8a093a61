' Starts the database (scripts/db.sh start: MariaDB and the SQL Server stand-in) when 127.0.0.1:1433 doesn't answer.
Public Class DatabaseFixture

    ' scripts/db.sh takes the stand-in's port from EXCISE_SQL_PORT as well
    Private Shared ReadOnly Port As String = If(Environment.GetEnvironmentVariable("EXCISE_SQL_PORT"), "1433")
    ''' <summary>
    ''' The connection string is built once per process. The port comes from EXCISE_SQL_PORT, or
    ''' 1433 when it is not set.
    ''' </summary>
    Public Shared ReadOnly ConnectionString As String = "Data Source=127.0.0.1," & Port & ";Initial Catalog=Excise;User ID=sa;Password=excise"

    Public Sub New()
        ' If something already accepts connections on the port, the script is not run.
        If Answers() Then Return
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' This walks up from the test output folder to the first folder holding scripts/db.sh. The
        ' script runs from there because its path is relative.
        Do While dir IsNot Nothing AndAlso Not IO.File.Exists(IO.Path.Combine(dir.FullName, "scripts", "db.sh"))
            dir = dir.Parent
        Loop
        Dim psi As New Diagnostics.ProcessStartInfo("bash", "scripts/db.sh start") With {.WorkingDirectory = dir.FullName, .UseShellExecute = False}
        Using p = Diagnostics.Process.Start(psi)
            ' Tests start only after the script has finished.
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' This only opens a TCP connection. A refused connection raises SocketException and gives
    ''' False, and no login is tried.
    ''' </summary>
    Private Shared Function Answers() As Boolean
        Try
            Using c As New Net.Sockets.TcpClient()
                c.Connect("127.0.0.1", CInt(Port))
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

End Class

''' <summary>
''' Every class marked Collection("Database") shares one DatabaseFixture, built before the first of
''' them runs, and xUnit does not run those classes in parallel with each other.
''' </summary>
<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
