' Wraps an existing TextBox and filters its keystrokes by one of three exclusive modes: whole
' numbers, decimals or ASCII letters. Ctrl_KeyPress picks the mode and, for the two numeric ones,
' hands the key to Check_NumericKey, which suppresses whatever is not allowed; IgnoreKey overrides
' every mode and blocks typing. When the box is validated in decimal mode, Format_Decimal rewrites
' the text with a fixed number of decimals. The constructor records the box's geometry so the Dock
' setter can restore it.
Imports System.Windows.Forms

Public Class fgTextBox
    Implements IDisposable

    Private WithEvents Ctrl As TextBox

    Private boIgnoreKey As Boolean = False
    Private boOnlyNumber As Boolean = False
    Private boOnlyLetter As Boolean = False
    Private boOnlyDecimal As Boolean = False
    Private boAllowNegative As Boolean = False
    Private intDecimals As Integer = 2
    ''' <summary>
    ''' The second character of 0.5 formatted in the current culture is its decimal separator: "0.5"
    ''' gives "." and "0,5" gives ",". It is read once, when the wrapper is created.
    ''' </summary>
    Private Decimaltrennzeichen As Char = Mid(0.5.ToString, 2, 1)

    Private OrigHeight As Integer
    Private OrigWidth As Integer
    Private OrigTop As Integer
    Private OrigLeft As Integer

    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Private Sub Check_NumericKey(ByVal sender As System.Windows.Forms.TextBox, ByVal e As System.Windows.Forms.KeyPressEventArgs, Optional ByVal bAllowDecimal As Boolean = True, Optional ByVal bAllowNegative As Boolean = True)
        '--Only /, numbers and backspace allowed--------
        With sender
            ' Digits 48 to 57, backspace 8 and Enter 13 pass unchanged.
            Select Case Asc(e.KeyChar)
                Case 48 To 57, 8, 13
                ' Minus is allowed only at the start, where no minus follows it, or when it
                ' replaces the whole text. It is always blocked when bAllowNegative is False.
                Case 45 '--Minus
                    ' Refused by default; only the checks below let it through.
                    e.Handled = True
                    If bAllowNegative Then
                        '--If on first position or Textselection over full text
                        If .SelectionStart = 0 AndAlso Mid(.Text, .SelectionLength + 1, 1) <> "-" OrElse .SelectionLength = .TextLength Then
                            e.Handled = False
                        End If
                    End If
                ' The separator is accepted once; if the text already holds one, even inside the
                ' selection, the next is refused. In whole-number mode it is always refused.
                Case Asc(Decimaltrennzeichen) '--Decimal
                    If bAllowDecimal Then
                        If .Text.IndexOf(Decimaltrennzeichen) >= 0 Then
                            e.Handled = True
                        End If
                    Else
                        e.Handled = True
                    End If
                ' Every other character is suppressed, control characters other than 8 and 13
                ' included.
                Case Else '--Keyletter disabled
                    e.Handled = True
            End Select
        End With

    End Sub
    Private Function Format_Decimal(ByVal sValue As String, Optional ByVal nDecimals As Integer = 2) As String
        ' Only in decimal mode and for text IsNumeric accepts; other text comes back unchanged.
        ' With 2 decimals and a dot culture, "3.14159" becomes "3.14" and "7" becomes "7.00".
        If boOnlyDecimal AndAlso IsNumeric(sValue) Then
            Format_Decimal = CDbl(sValue).ToString("F" & nDecimals.ToString)
        Else
            Format_Decimal = sValue
        End If
    End Function
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Public Sub New(ByVal Target As TextBox, Optional ByVal TextAlignment As Integer = 0)
        Ctrl = Target
        ' Geometry is recorded before the alignment and Multiline change, so Dock restores the
        ' size and position the box had when it was handed in.
        OrigHeight = Ctrl.Height
        OrigWidth = Ctrl.Width
        OrigTop = Ctrl.Top
        OrigLeft = Ctrl.Left
        ' TextAlign takes the HorizontalAlignment value, 1 Right and 2 Center, and Multiline is
        ' switched on only for those two.
        If TextAlignment = 2 Or TextAlignment = 1 Then
            Ctrl.TextAlign = TextAlignment
            Ctrl.Multiline = True
        End If
    End Sub
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################

#Region "Field Properties"
    Property AllowNegative() As Boolean
        Get
            AllowNegative = boAllowNegative
        End Get
        Set(ByVal Value As Boolean)
            boAllowNegative = Value
        End Set
    End Property
    Property Decimals() As Integer
        Get
            Decimals = intDecimals
        End Get
        Set(ByVal Value As Integer)
            intDecimals = Value
        End Set
    End Property
    Property OnlyDecimal() As Boolean
        Get
            OnlyDecimal = boOnlyDecimal
        End Get
        Set(ByVal Value As Boolean)
            ' The three filter flags exclude each other: setting any of them, even to False,
            ' clears the other two, so OnlyNumber = False also ends decimal mode.
            boOnlyDecimal = Value
            boOnlyNumber = False
            boOnlyLetter = False
        End Set
    End Property
    Property OnlyNumber() As Boolean
        Get
            OnlyNumber = boOnlyNumber
        End Get
        Set(ByVal Value As Boolean)
            boOnlyDecimal = False
            boOnlyNumber = Value
            boOnlyLetter = False
        End Set
    End Property
    Property OnlyLetter() As Boolean
        Get
            OnlyLetter = boOnlyLetter
        End Get
        Set(ByVal Value As Boolean)
            boOnlyDecimal = False
            boOnlyNumber = False
            boOnlyLetter = Value
        End Set
    End Property
#End Region

#Region "General Properties"

    Public ReadOnly Property ControlRef() As Control
        Get
            Return Ctrl
        End Get
    End Property

    Public ReadOnly Property DLLVersion() As Double
        Get
            Return 1.01
        End Get
    End Property


    ''' <summary>
    ''' Brackets let the keyword ReadOnly serve as the property name.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return Ctrl.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Ctrl.ReadOnly = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return Ctrl.Text
        End Get
        Set(ByVal Value As String)
            Ctrl.Text = Value
        End Set
    End Property
    Public Property [MaxLength]() As Integer
        Get
            Return Ctrl.MaxLength
        End Get
        Set(ByVal Value As Integer)
            Ctrl.MaxLength = Value
        End Set
    End Property
    ''' <summary>
    ''' While True, KeyPress suppresses every character, backspace included, and KeyDown blocks
    ''' Delete, whatever filter mode is set.
    ''' </summary>
    Public Sub IgnoreKey(ByVal Value As Boolean)
        boIgnoreKey = Value
    End Sub
    Public Property BorderStyle() As Integer
        Get
            BorderStyle = Ctrl.BorderStyle
        End Get
        Set(ByVal Value As Integer)
            ' Values 0 to 2 are BorderStyle None, FixedSingle and Fixed3D; any other value is
            ' ignored.
            If Value >= 0 And Value < 3 Then Ctrl.BorderStyle = Value
        End Set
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

    Public Property Dock() As Integer
        Get
            Return Ctrl.Dock
        End Get
        Set(ByVal Value As Integer)
            Ctrl.Dock = Value
            ' For every style but Fill the size and position from construction are written back,
            ' so Dock None puts the box where it started.
            If Not Value = DockStyle.Fill Then
                Ctrl.Height = OrigHeight
                Ctrl.Width = OrigWidth
                Ctrl.Top = OrigTop
                Ctrl.Left = OrigLeft
            End If
        End Set
    End Property
    Public Property Wrap() As Boolean
        Get
            Wrap = Ctrl.WordWrap
        End Get
        Set(ByVal Value As Boolean)
            ' WordWrap takes effect only when Multiline is on, as the constructor sets it for
            ' alignments 1 and 2.
            Ctrl.WordWrap = Value
        End Set
    End Property
#End Region ' General Properties

#Region "Field"
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Private Sub Ctrl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Ctrl.KeyPress
        If Not boIgnoreKey Then
            If boOnlyNumber Then
                ' Whole numbers: no separator, and a minus only if AllowNegative is True.
                Check_NumericKey(Ctrl, e, False, AllowNegative)
            ElseIf boOnlyDecimal Then
                ' Decimal mode passes the defaults, so a minus is allowed here whatever
                ' AllowNegative holds.
                Check_NumericKey(Ctrl, e)
            ElseIf boOnlyLetter Then
                ' Only ASCII A-Z and a-z, backspace (8) and Enter (13) pass, so accented letters are
                ' refused.
                If Asc(e.KeyChar) > 64 And Asc(e.KeyChar) < 91 Or Asc(e.KeyChar) > 96 And Asc(e.KeyChar) < 123 Or Asc(e.KeyChar) = 8 Or Asc(e.KeyChar) = 13 Then
                    e.Handled = False
                Else
                    e.Handled = True
                End If
            Else
                ' No mode set: every key passes.
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Private Sub Ctrl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Ctrl.KeyDown
        If boIgnoreKey Then
            ' Delete arrives only in KeyDown, not as a KeyPress character, so it has to be blocked
            ' here for IgnoreKey to freeze the text.
            If e.KeyCode = Keys.Delete Then e.Handled = True
        End If
    End Sub
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Private Sub Ctrl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ctrl.Validated
        ' Validated fires once focus has left and validation succeeded; in decimal mode this
        ' normalises the text, so "2" with Decimals 3 becomes "2.000" under a dot culture.
        Ctrl.Text = Format_Decimal(Ctrl.Text, intDecimals)
    End Sub
#End Region ' Field

#Region "IDisposable Support"

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Ctrl Is Nothing Then
            ' Disposes the caller's TextBox, which the wrapper did not create.
            Ctrl.Dispose()
        End If
    End Sub

#End Region

End Class
