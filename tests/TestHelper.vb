Imports System.Reflection

' Every test shares clsCommon's and clsConfig's shared fields and one X display, so they run
' one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches the forms' private handlers and fields the way their events and the running job do.
''' </summary>
Friend Module TestHelper
    Private Const ALL As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly

    Public Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Dim t As Type = target.GetType()
        Do While t IsNot Nothing
            Dim m As MethodInfo = t.GetMethod(name, ALL)
            If m IsNot Nothing Then
                Try
                    Return m.Invoke(target, args)
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
            End If
            t = t.BaseType
        Loop
        Throw New MissingMethodException(name)
    End Function

    Public Sub SetPrivate(target As Object, name As String, value As Object)
        target.GetType().GetField(name, ALL).SetValue(target, value)
    End Sub

    Public Function Ctl(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' A config file beside commein.exe makes that folder the config folder (frmMain_Load).
    ''' </summary>
    Public ReadOnly Property ConfigPath As String
        Get
            Return Path.Combine(Path.GetDirectoryName(GetType(frmMain).Assembly.Location), "commein.config")
        End Get
    End Property

    ''' <summary>
    ''' A config file holding the attributes that load requires, plus the given ones.
    ''' </summary>
    Public Sub WriteConfig(configFile As String, ParamArray attributes() As String)
        Dim attrs As New List(Of String) From {"fps=""30""", "comment_rows=""12""", "comment_display_time=""5""", "comment_shift=""0""", "comment_display_max=""0""", "main_window_left=""0""", "main_window_top=""0"""}
        attrs.AddRange(attributes)
        File.WriteAllText(configFile, "<?xml version=""1.0"" encoding=""utf-8""?><config><setting " & String.Join(" ", attrs) & " /></config>")
    End Sub

    Public Function NewTempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "commein-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
