Imports System.CodeDom.Compiler
Imports System.Reflection
Imports System.Text

Namespace FENRIZA.SharedRemoting

    ''' <summary>
    ''' Compiles script text in memory (Language 0 = VB, 1 = C#) and runs one of its functions.
    ''' </summary>
    Public Class cFENRIZAScripter

        ''' <summary>
        ''' _CompiledText and _CompiledLanguage record what _Compiled was built from, so Run can
        ''' tell when the script has to be compiled again.
        ''' </summary>
        Private _ScriptText As String = ""
        Private _Language As Integer
        ''' <summary>
        ''' Reference paths are kept in insertion order; AddReference keeps out duplicates, ignoring
        ''' case.
        ''' </summary>
        Private ReadOnly _References As New List(Of String)
        Private _Compiled As Assembly
        Private _CompiledText As String
        Private _CompiledLanguage As Integer

        Public Sub New()
        End Sub

        Public Property ScriptText As String
            Get
                Return _ScriptText
            End Get
            Set(value As String)
                ' The text goes through FENRIZALib.StringUtils.GetString with an empty default.
                _ScriptText = FENRIZALib.StringUtils.GetString(value, "")
            End Set
        End Property

        ''' <summary>0 = VB, 1 = C#.</summary>
        Public Property Language As Integer
            Get
                Return _Language
            End Get
            Set(value As Integer)
                ' Not checked: Compile tests only for 1, so every other value compiles as VB.
                _Language = value
            End Set
        End Property

        ''' <summary>Adds assembly paths the script is compiled against (each once).</summary>
        Public Sub AddReference(ByVal References As String())
            ' A Nothing array is ignored; empty entries and paths already present are skipped one
            ' by one.
            If References Is Nothing Then Return
            For Each sRef As String In References
                If Not String.IsNullOrEmpty(sRef) AndAlso Not _References.Contains(sRef, StringComparer.OrdinalIgnoreCase) Then _References.Add(sRef)
            Next
        End Sub

        ''' <summary>The file paths of the assembly and of the loaded assemblies it references.</summary>
        Public Function GetRunningAssemblies(ByVal pAssembly As Assembly) As String()
            Dim result As New List(Of String)
            ' Dynamic assemblies have no file, and assemblies loaded from bytes report an empty
            ' Location, so neither can be passed to the compiler as a reference.
            If Not pAssembly.IsDynamic AndAlso pAssembly.Location <> "" Then result.Add(pAssembly.Location)
            Dim loaded As Assembly() = AppDomain.CurrentDomain.GetAssemblies()
            For Each an As AssemblyName In pAssembly.GetReferencedAssemblies()
                ' An assembly already loaded in this AppDomain that matches the reference is
                ' preferred over loading a new one.
                Dim match As Assembly = loaded.FirstOrDefault(Function(a) AssemblyName.ReferenceMatchesDefinition(an, a.GetName()))
                If match Is Nothing Then
                    Try
                        ' When loading fails, only that reference is skipped, so the list may lack
                        ' some references rather than the call failing.
                        match = Assembly.Load(an)
                    Catch ex As Exception
                        Continue For
                    End Try
                End If
                ' Only direct references are walked, not their own references, and the same path
                ' is added once.
                If Not match.IsDynamic AndAlso match.Location <> "" AndAlso Not result.Contains(match.Location) Then result.Add(match.Location)
            Next
            Return result.ToArray()
        End Function

        ''' <summary>
        ''' Compiles the script; "" on success, else the compiler's errors, one a line (or why the
        ''' compiler could not be run).
        ''' </summary>
        Public Function Compile() As String
            ' Cleared first, so a failed compile leaves no stale assembly and the next Run
            ' compiles again.
            _Compiled = Nothing
            Dim provider As CodeDomProvider
            If _Language = 1 Then
                provider = New Microsoft.CSharp.CSharpCodeProvider()
            Else
                provider = New Microsoft.VisualBasic.VBCodeProvider()
            End If
            Using provider
                ' Only the paths given through AddReference are passed to the compiler as
                ' references.
                Dim options As New CompilerParameters(_References.ToArray())
                ' The assembly is built in memory as a library, so the script needs no entry
                ' point.
                options.GenerateInMemory = True
                options.GenerateExecutable = False
                Dim results As CompilerResults
                Try
                    ' Compiler errors do not throw; they come back in results.Errors and are
                    ' handled below.
                    results = provider.CompileAssemblyFromSource(options, _ScriptText)
                Catch ex As SystemException
                    ' The compiler itself could not be run (e.g. no VB compiler on this machine).
                    Return ex.Message
                End Try
                Dim sb As New StringBuilder
                For Each err As CompilerError In results.Errors
                    If err.IsWarning Then Continue For
                    sb.AppendLine(String.Format("Line {0}: {1} {2}", err.Line, err.ErrorNumber, err.ErrorText))
                Next
                ' On any error the text is returned and _Compiled stays Nothing.
                If sb.Length > 0 Then Return sb.ToString()
                ' Text and language are recorded only after a successful compile, so Run compares
                ' against what actually built.
                _Compiled = results.CompiledAssembly
                _CompiledText = _ScriptText
                _CompiledLanguage = _Language
            End Using
            Return ""
        End Function

        ''' <summary>
        ''' Runs ClassName.FunctionName(Args) of the script (compiling it first when the text or
        ''' language changed) and returns its result as text, or the compile errors.
        ''' </summary>
        Public Function Run(ByVal ClassName As String, ByVal FunctionName As String, ByRef Args As Object()) As String
            ' Compiles when nothing is built yet or when ScriptText or Language changed since the
            ' last successful compile, so changes between runs are picked up.
            If _Compiled Is Nothing OrElse _CompiledText <> _ScriptText OrElse _CompiledLanguage <> _Language Then
                Dim sErrors As String = Compile()
                If sErrors <> "" Then Return sErrors
            End If
            ' This lookup needs the full name including any namespace, ignoring case; the next
            ' line falls back to the simple type name and takes the first match.
            Dim t As Type = _Compiled.GetType(ClassName, False, True)
            If t Is Nothing Then t = _Compiled.GetTypes().FirstOrDefault(Function(x) String.Equals(x.Name, ClassName, StringComparison.OrdinalIgnoreCase))
            If t Is Nothing Then Throw New ArgumentException("Script class " & ClassName & " not found.", "ClassName")
            ' Lookup by name ignoring case; if the class has overloads of that name, GetMethod
            ' throws AmbiguousMatchException.
            Dim method As MethodInfo = t.GetMethod(FunctionName, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If method Is Nothing Then Throw New ArgumentException("Script function " & ClassName & "." & FunctionName & " not found.", "FunctionName")
            Dim target As Object = Nothing
            ' Instance methods need a public parameterless constructor, and a new instance is made
            ' on each call, so no state survives between runs.
            If Not method.IsStatic Then target = Activator.CreateInstance(t)
            ' Args must match the method's parameters in count and type; an exception thrown
            ' inside the script reaches the caller wrapped in TargetInvocationException.
            Dim result As Object = method.Invoke(target, Args)
            ' A Nothing result and an empty string both come back as "".
            If result Is Nothing Then Return ""
            Return result.ToString()
        End Function

    End Class

End Namespace
