' Finds the development environment's automation object for the current process in the COM Running
' Object Table, then copies the active project's properties into a name-to-text table. The
' constructor runs init, which calls GetMSDEVFromGIT to set _oDTE. If no entry matches, the table
' stays empty and every lookup returns an empty string. Sorted property names also build an HTML
' listing in AllProjectProperties.
Imports EnvDTE
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Collections

Imports VB = Microsoft.VisualBasic

Public Class ControlDesignerHelper

  Private _oDTE As DTE = Nothing

  ''' <summary>
  ''' Filled only by init: keys are property names, values are their text, or "" when reading the
  ''' value fails.
  ''' </summary>
  Private ProjectPropertiesHashTable As New Hashtable
  Private ProjectPropertiesArrayList As New ArrayList

  Public AllProjectProperties As String = ""

  Public ReadOnly Property ProjectPath() As String
    Get
      Return ProjectProperties("FullPath")
    End Get
  End Property

  Sub New()
    init()
  End Sub

  ''' <summary>
  ''' Unknown keys return "", so callers cannot tell a missing property from an empty one.
  ''' </summary>
  Function ProjectProperties(ByVal key As String) As String
    If ProjectPropertiesHashTable.ContainsKey(key) Then
      Return ProjectPropertiesHashTable(key).ToString
    Else
      Return ""
    End If
  End Function

  <DllImport("ole32.dll")> _
  Private Shared Function GetRunningObjectTable(ByVal reserved As Integer, ByRef prot As IRunningObjectTable) As Integer
  End Function

  <DllImport("ole32.dll")> _
  Private Shared Function CreateBindCtx(ByVal reserved As Integer, ByRef ppbc As IBindCtx) As Integer
  End Function

  Private Sub GetMSDEVFromGIT(ByVal left As String, ByVal right As String)
    ' Purpose : Get the MS Development Enviroment from the Running Object Table
    ' Input   : left [i] - the beginning of the string to be searched
    '           right [i] - the end of the string to be searched
    ' Remarks : Reference System.Runtime.InteropServices
    '         : CODE TAKEN FROM A C++ sample file that was found at
    '         : http://www.developerfusion.co.uk/resources/attachment/7/runningrot.zip
    '           NOTE that the string comparison was case sensitive in the C++ (and now VB.Net)

    Dim icount As Integer
    Dim obj As IRunningObjectTable = Nothing
    Dim enumMoniker As IEnumMoniker = Nothing
    Dim ctx As IBindCtx = Nothing
    Dim oDisplayName As String = ""
    Dim pObj As Object = Nothing

    Try
      Call GetRunningObjectTable(0, obj)
      obj.EnumRunning(enumMoniker)
      enumMoniker.Reset()

      Dim rgelt(1) As IMoniker

      ' Next returns 0 while it fetched a moniker. When several display names match, the last one
      ' wins, because _oDTE is overwritten each time.
      While enumMoniker.Next(1, rgelt, icount) = 0
        Call CreateBindCtx(0, ctx)
        rgelt(0).GetDisplayName(ctx, Nothing, oDisplayName)
        If oDisplayName.StartsWith(left) AndAlso oDisplayName.EndsWith(right) Then
          obj.GetObject(rgelt(0), pObj)
          _oDTE = CType(pObj, DTE)
        End If
      End While
    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  Sub init()
    Dim ValueString As String = ""

    ProjectPropertiesHashTable.Clear()

    ' Matches a display name that starts with this prefix and ends with this process's id, e.g. a
    ' name ending in "1234" when the process id is 1234.
    Call GetMSDEVFromGIT("!VisualStudio.DTE.8", System.Diagnostics.Process.GetCurrentProcess.Id.ToString)

    If _oDTE IsNot Nothing Then

      With _oDTE

        ' Only the first active project is read.
        Dim projprop As Properties = CType(CType(.ActiveSolutionProjects, Array).GetValue(0), Project).Properties
        ' The Properties collection is indexed from 1.
        For i As Integer = 1 To projprop.Count

          ValueString = ""
          ' Reading a value can throw; such properties keep "" as their value.
          Try
            If projprop.Item(i).Value IsNot Nothing Then
              ValueString = projprop.Item(i).Value.ToString
            End If
          Catch
          End Try

          ' Add throws on a duplicate name, so the first value stored is kept.
          Try
            ProjectPropertiesHashTable.Add(projprop.Item(i).Name, ValueString)
          Catch
          End Try
        Next

        ProjectPropertiesArrayList = New ArrayList(ProjectPropertiesHashTable.Keys)
        ProjectPropertiesArrayList.Sort()

        AllProjectProperties = "<BR>ControlDesignerHelper Project Properties"
        For i As Integer = 0 To ProjectPropertiesArrayList.Count - 1
          ' Entries are numbered from 1 in sorted name order.
          AllProjectProperties &= "<BR>&nbsp;&nbsp;" & (i + 1).ToString & " <B>" & _
           ProjectPropertiesArrayList(i).ToString & "</B> - " & _
           ProjectPropertiesHashTable(ProjectPropertiesArrayList(i).ToString).ToString
        Next

      End With

    End If
  End Sub

End Class
