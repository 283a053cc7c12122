'----------------------------------------------------------------------------------------------
'Stand-in for the AU host application, a large Windows program that can't be had here. It does
'the host's part and no more: it writes the registry values of the host's installation, docks
'the real CostForm in a window and hands it an application object with only the members that
'CostForm.vb calls, over a flowsheet read from a file.
'Start: mono AU.exe <interface database> <flowsheet file> [cost basis]
'----------------------------------------------------------------------------------------------

Public Module AU

    ' Docks a new CostForm in a window, as the host does, and returns the window.
    Public Function Dock(ByVal Args() As String) As Form
        Dim AUapp As New AUApplication(Args(0), Args(1))
        Dim RegKey As String = "SOFTWARE\BelneLia\Aspen Utilities\" & Left(AUapp.Version, 4)
        Dim Window As New Form
        Dim Control As CostForm

        ' The ADODB stand-in opens the attached file, so any server name will do.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegKey & "\Databases").SetValue("InterfaceProvider", "localhost")
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegKey & "\Settings").SetValue("CostBasis", If(Args.Length > 2, Args(2), ""))

        Control = New CostForm
        Window.Text = "AU"
        Window.ClientSize = Control.Size
        Window.Controls.Add(Control)
        Control.ControlContext = AUapp
        Dock = Window
    End Function

    ' When the window closes, every flowsheet variable is printed in the file's own form.
    <STAThread()> Sub Main(ByVal Args() As String)
        Dim Window As Form = Dock(Args)
        Dim AUapp As AUApplication = CType(Window.Controls(0), CostForm).ControlContext

        Application.Run(Window)
        AUapp.ActiveDocument.Flowsheet.Write(Console.Out)
    End Sub

End Module

Public Class AUApplication
    Public Version As String = "38.0"
    Public ActiveDocument As New Document
    Private Oleinterface As New Oleinterface

    Public Sub New(ByVal InterfaceDB As String, ByVal FlowsheetFile As String)
        Oleinterface.GetInterfaceDB = InterfaceDB
        ActiveDocument.Flowsheet.Read(FlowsheetFile)
    End Sub

    Public ReadOnly Property Application() As AUApplication
        Get
            Application = Me
        End Get
    End Property

    ' Only "AUOptimiser.Oleinterface" is asked for.
    Public Function ApplicationData(ByVal Name As String) As Object
        ApplicationData = Oleinterface
    End Function

    ' The host's message window.
    Public Sub Msg(ByVal Text As String)
        Console.WriteLine(Text)
    End Sub
End Class

Public Class Oleinterface
    Public GetInterfaceDB As String
End Class

Public Class Document
    Public Flowsheet As New Flowsheet
End Class

Public Class Flowsheet
    Private Blocks As New Dictionary(Of String, Block)

    Public Function Resolve(ByVal Name As String) As Block
        Resolve = Blocks(Name)
    End Function

    ' One variable a line, tab-separated: block name, variable path, value. A value in braces
    ' is a set of strings, {} an empty one; any other value is a number.
    Public Sub Read(ByVal FileName As String)
        Dim Parts() As String
        Dim aVar As Variable

        For Each Line As String In File.ReadAllLines(FileName)
            Parts = Line.Split(vbTab)
            If Not Blocks.ContainsKey(Parts(0)) Then Blocks(Parts(0)) = New Block With {.Name = Parts(0)}
            aVar = New Variable With {.BlockName = Parts(0), .Path = Parts(1)}
            If Parts(2).StartsWith("{") Then
                aVar.Value = New StringSet
                aVar.Value.AddValues(Parts(2).Trim("{"c, "}"c).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries))
            Else
                aVar.Value = Val(Parts(2))
            End If
            Blocks(Parts(0)).Variables.Add(aVar)
        Next
    End Sub

    Public Sub Write(ByVal Out As TextWriter)
        For Each aBlock As Block In Blocks.Values
            For Each aVar As Variable In aBlock.Variables
                Out.WriteLine(aVar.BlockName & vbTab & aVar.Path & vbTab & aVar.Value.ToString())
            Next
        Next
    End Sub
End Class

Public Class Block
    Public Name As String
    Public Variables As New List(Of Variable)

    ' ~ and * each stand for any run of characters; the rest of the pattern is literal.
    Public Function FindMatchingVariables(ByVal Pattern As String) As List(Of Variable)
        Dim Expression As String = "^" & Regex.Escape(Pattern).Replace("~", ".*").Replace("\*", ".*") & "$"
        FindMatchingVariables = Variables.FindAll(Function(aVar) Regex.IsMatch(aVar.Path, Expression))
    End Function
End Class

Public Class Variable
    Public BlockName As String
    Public Path As String
    Public Value As Object

    Public Function GetPath() As String
        GetPath = BlockName & "." & Path
    End Function
End Class

' A TierList value.
Public Class StringSet
    Inherits List(Of String)

    Public Sub AddValues(ByVal ParamArray Values() As String)
        For Each Value As String In Values
            If Not Contains(Value) Then Add(Value)
        Next
    End Sub

    Public Overrides Function ToString() As String
        ToString = "{" & String.Join(",", Me) & "}"
    End Function
End Class
