Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' The forms' .resources name their reader as System.Resources.Extensions 4.0.0.0; each program's .exe.config
' redirects that to the copy beside it, the test host has no such redirect: it is given here for every test.
<Assembly: TestFramework("SuiteTests.ResourcesExtensionsBinding", "SuiteTests")>

''' <summary>
''' The forms lay themselves out from their embedded .resx (resources.ApplyResources in InitializeComponent):
''' every Form and UserControl of every WinForms program or library built into bin/ is created, and none may
''' fail for a missing resource set. Other failures (globals a form's code expects to be set) are not counted.
''' </summary>
Public Class FormResourcesTests

    Private Shared ReadOnly BinDir As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(FormResourcesTests).Assembly.Location), "..", "..", "bin"))

    <Fact>
    Public Sub EveryFormFindsItsResources()
        Dim Missing As New List(Of String)
        Dim Created As Integer
        For Each FileName As String In Directory.GetFiles(BinDir)
            Dim Name As String = Path.GetFileNameWithoutExtension(FileName)
            If Not (FileName.EndsWith(".exe") OrElse FileName.EndsWith(".dll")) OrElse Name.StartsWith("System.") OrElse
               Name.StartsWith("Microsoft.") OrElse Name = "Infragistics" Then Continue For
            Dim Asm As Assembly
            Try
                Asm = Assembly.LoadFrom(FileName)
                If Not Asm.GetReferencedAssemblies().Any(Function(r) r.Name = "System.Windows.Forms") Then Continue For
            Catch ex As BadImageFormatException
                Continue For
            End Try
            Dim Types() As Type
            Try
                Types = Asm.GetTypes()
            Catch ex As ReflectionTypeLoadException
                Types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            For Each FormType As Type In Types
                Try
                    If FormType.IsAbstract OrElse FormType.ContainsGenericParameters OrElse
                       Not (GetType(Form).IsAssignableFrom(FormType) OrElse GetType(UserControl).IsAssignableFrom(FormType)) OrElse
                       FormType.GetConstructor(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, Type.EmptyTypes, Nothing) Is Nothing Then Continue For
                Catch ex As Exception
                    Continue For        ' a type built on a library that is not to be had here (WPF, Telerik)
                End Try
                Dim Failure As Exception = Nothing
                ' On a thread of its own: a form whose code stops on a message box must not stop the run.
                Dim Worker As New Thread(Sub()
                                             Try
                                                 Dim Instance As Control = CType(Activator.CreateInstance(FormType, True), Control)
                                                 Instance.Dispose()
                                             Catch ex As Exception
                                                 Failure = ex
                                             End Try
                                         End Sub)
                Worker.IsBackground = True
                Worker.SetApartmentState(ApartmentState.STA)
                Worker.Start()
                If Not Worker.Join(20000) Then Continue For
                Created += 1
                Dim Cause As Exception = Failure
                While Cause IsNot Nothing AndAlso Not TypeOf Cause Is MissingManifestResourceException
                    Cause = Cause.InnerException
                End While
                If Cause IsNot Nothing Then Missing.Add(FormType.FullName & " (" & Name & "): " & Cause.Message)
            Next
        Next
        Assert.True(Created > 0, "no form found in " & BinDir)
        Assert.True(Missing.Count = 0, String.Join(Environment.NewLine, Missing))
    End Sub

End Class

''' <summary>xunit's framework with one addition: System.Resources.Extensions resolves to the copy built beside the tests.</summary>
Public Class ResourcesExtensionsBinding
    Inherits Sdk.XunitTestFramework

    Public Sub New(ByVal MessageSink As Abstractions.IMessageSink)
        MyBase.New(MessageSink)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf Resolve
    End Sub

    Private Shared Function Resolve(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
        If New AssemblyName(e.Name).Name <> "System.Resources.Extensions" Then Return Nothing
        Dim Here As String = Path.GetDirectoryName(GetType(ResourcesExtensionsBinding).Assembly.Location)
        For Each Dir As String In {Here, Path.Combine(Here, "..", "..", "bin")}
            Dim FileName As String = Path.Combine(Dir, "System.Resources.Extensions.dll")
            If File.Exists(FileName) Then Return Assembly.LoadFrom(FileName)
        Next
        Return Nothing
    End Function

End Class
