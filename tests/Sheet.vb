Imports System.Drawing.Printing
Imports System.Reflection

' Forms and the one shared connection of each part can't be used by two tests at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A part's Form1, shown as the program shows it: Form1_Load reads SQL_FILE and opens the part's Cn.
''' The tables are emptied through Cn, and the form's own members are reached by name.
''' </summary>
Public Class Sheet
    Implements IDisposable

    Private Const Members = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    Private ReadOnly Form As Form
    Private ReadOnly Cn As Object

    Public Sub New(form As Form)
        Me.Form = form
        form.Show()
        Cn = form.GetType().Assembly.GetType(form.GetType().Namespace & ".Module1").GetField("Cn").GetValue(Nothing)
        Execute("DELETE FROM m_syunyu; DELETE FROM m_shisyutu; DELETE FROM m_kamoku3; DELETE FROM m_tucho")
    End Sub

    ''' <summary>A date as the tables hold it: 2025年05月03日.</summary>
    Public Shared Function Day(y As Integer, m As Integer, d As Integer) As String
        Return y & "年" & m.ToString("00") & "月" & d.ToString("00") & "日"
    End Function

    Public Sub Execute(sql As String, ParamArray values() As Object)
        Dim command = Cn.CreateCommand()
        command.CommandText = sql
        For i = 0 To values.Length - 1
            command.Parameters.AddWithValue("@p" & i, values(i))
        Next
        command.ExecuteReader().Close()
        command.Dispose()
    End Sub

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return Value(Form, name)
        End Get
    End Property

    Private Shared Function Value(owner As Object, name As String) As Object
        Dim field = owner.GetType().GetField(name, Members)
        If field IsNot Nothing Then Return field.GetValue(owner)
        Return owner.GetType().GetProperty(name, Members).GetValue(owner)
    End Function

    ''' <summary>Picks items of ComboBox1, ComboBox2 … by index and runs Getmeisai, as 印刷 does.</summary>
    Public Sub Getmeisai(ParamArray indexes() As Integer)
        For i = 0 To indexes.Length - 1
            Me("ComboBox" & (i + 1)).SelectedIndex = indexes(i)
        Next
        Form.GetType().GetMethod("Getmeisai", Members).Invoke(Form, Nothing)
    End Sub

    ''' <summary>The first count rows of the array: the label, then the amounts as printed, trimmed.</summary>
    Public Function Rows(array As String, count As String) As List(Of String())
        Rows = New List(Of String())
        Dim all As Array = Me(array)
        For i = 0 To Me(count) - 1
            Dim row = all.GetValue(i)
            Dim label As String = If(row.GetType().GetField("sData"), row.GetType().GetField("sdate")).GetValue(row)
            Dim amounts As String() = Value(row, "sum1")
            Rows.Add({label}.Concat(amounts.Select(Function(a) If(a, "").Trim())).ToArray())
        Next
    End Function

    ''' <summary>Renders PrintDocument1 as the preview does and returns the number of pages.</summary>
    Public Function Preview() As Integer
        Dim document As PrintDocument = Me("PrintDocument1")
        Dim controller As New PreviewPrintController
        document.PrintController = controller
        document.Print()
        Return controller.GetPreviewPageInfo().Length
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Form.Dispose()
    End Sub
End Class
