''' <summary>
''' Creates a DateTimePicker, places it on the given parent control and exposes its value as
''' strings, ticks and display switches. The constructor builds the picker, chooses its display
''' format and adds it to the parent's Controls, and Dispose releases it. Each change of the
''' picker's value is passed on through the wrapper's own ValueChanged event, whose sender is an
''' array holding the wrapper and the event name, not the picker.
''' </summary>
Public Class fgCalendar
    Implements IDisposable
    Private WithEvents Ctrl As DateTimePicker
    Private CtrlFormat As DateTimePickerFormat
    Public Event ValueChanged As EventHandler

    Private eventClickObject() As Object
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Public Sub New(ByVal FormName As Windows.Forms.Control, ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, Optional ByVal Format As Integer = 1)
        Ctrl = New DateTimePicker()
        ' Format codes 1, 2 and 3 select Short, Long and Time display; any other code, 0 included,
        ' falls back to Short.
        Select Case Format
            Case 1
                CtrlFormat = Windows.Forms.DateTimePickerFormat.Short
            Case 2
                CtrlFormat = Windows.Forms.DateTimePickerFormat.Long
            Case 3
                CtrlFormat = Windows.Forms.DateTimePickerFormat.Time
            Case Else
                CtrlFormat = Windows.Forms.DateTimePickerFormat.Short
        End Select
        With Ctrl
            .Left = Left
            .Top = Top
            .Width = Width
            .Format = CtrlFormat
        End With

        FormName.Controls.Add(Ctrl)
        ' Built once and reused as the sender of every ValueChanged raise, so a handler casts
        ' sender to Object() and finds the wrapper at index 0 and the name at index 1.
        eventClickObject = New Object() {Me, "ValueChanged"}
    End Sub
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Private Sub Ctrl_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ctrl.ValueChanged
        ' EventArgs is passed as Nothing, so handlers must not read e.
        RaiseEvent ValueChanged(eventClickObject, Nothing)
    End Sub
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################

    Public Property FontSize() As Integer
        Get
            ' Font.Size is a Single, and the implicit conversion to Integer rounds, so an
            ' 8.25-point font reads back as 8.
            Return Ctrl.Font.Size
        End Get
        Set(ByVal Value As Integer)
            ' Sizes below 1 are raised to 1; the new font keeps the family name but is always
            ' Regular, so bold or italic is dropped.
            If Value < 1 Then Value = 1
            Ctrl.Font = New Font(Ctrl.Font.Name, Value, FontStyle.Regular)
        End Set
    End Property

    Public Property Value() As String
        Get
            ' The Date becomes a String through VB's implicit conversion, which follows the
            ' current culture; the setter parses with CDate, also culture-bound, and throws on
            ' text it cannot parse.
            Return Ctrl.Value
        End Get
        Set(ByVal Value As String)
            Ctrl.Value = CDate(Value)
        End Set
    End Property
    Public Property DateStr() As String
        Get
            ' Value.Date carries a midnight time, and VB's string conversion of a midnight value
            ' writes only the date part, which the TimeStr setter builds on.
            Return Ctrl.Value.Date
        End Get
        Set(ByVal Value As String)
            Ctrl.Value = CDate(Value)
        End Set
    End Property
    Public Property TimeStr() As String
        Get
            Return Ctrl.Value.ToLongTimeString
        End Get
        Set(ByVal Value As String)
            ' Joins the current date string with the new time and parses both, so the date stays
            ' and only the time changes: "14:30" keeps today's date at 14:30.
            Ctrl.Value = CDate(DateStr & " " & Value)
        End Set
    End Property
    Public ReadOnly Property Ticks() As Long
        Get
            Return Ctrl.Value.Ticks
        End Get
    End Property
    Public Property Visible() As Boolean
        Get
            Return Ctrl.Visible
        End Get
        Set(ByVal Value As Boolean)
            Ctrl.Visible = Value
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return Ctrl.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Ctrl.Enabled = Value
        End Set
    End Property

#Region "IDisposable Support"

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The picker was created in the constructor, so the wrapper owns it and disposes it here.
        If Not Ctrl Is Nothing Then Ctrl.Dispose()
    End Sub
#End Region


End Class
