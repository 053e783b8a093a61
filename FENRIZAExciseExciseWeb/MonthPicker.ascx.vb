' A user control that turns a month bit-flag value into twelve checkboxes and back again. Month n
' uses bit n-1 of _SelectedMonths, so January is value 1 and December is 2048. SetChecks copies
' the stored value onto the checkboxes, and StoreCheckValues reads the checkboxes back into it.
' Both getters call StoreCheckValues first, so they return what the form currently shows.
' MonthControl maps month numbers 1–12 to their checkboxes for every loop.
Imports System.Web.UI.WebControls

Partial Class MonthPicker
    Inherits ExciseWebControl

    Private _SelectedMonths As FENRIZA.Excise.Remoting.cAccount.ReturnMonthsEnum

    ' Interface for parent page to set or retrieve the Months that have been selected.
    ' It is of type Int32, matching the ReturnMonthsEnum Enumeration
    Public Property SelectedMonths() As FENRIZA.Excise.Remoting.cAccount.ReturnMonthsEnum
        Get
            ' The value is rebuilt from the checkboxes on every read, so a value set through this
            ' property's setter without calling SetChecks is overwritten by the boxes.
            StoreCheckValues()
            Return _SelectedMonths
        End Get
        Set(ByVal Value As FENRIZA.Excise.Remoting.cAccount.ReturnMonthsEnum)
            _SelectedMonths = Value
        End Set
    End Property

    Public Property SelectedMonthsInt() As Object
        Get
            StoreCheckValues()
            Return CType(_SelectedMonths, Int32)
        End Get
        Set(ByVal Value As Object)
            ' Unlike the SelectedMonths setter, this one also updates the checkboxes straight
            ' away.
            _SelectedMonths = CType(FENRIZALib.Conversion.CIntFromObj(Value), FENRIZA.Excise.Remoting.cAccount.ReturnMonthsEnum)
            SetChecks()
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            ' January's box stands for all twelve, because the setter always changes them
            ' together.
            Return chkJan.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Dim nLoop As Integer

            For nLoop = 1 To 12
                MonthControl(nLoop).Enabled = Value
            Next
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' On postback the checkboxes keep their posted state, and the getters read that state.
        If Not IsPostBack Then
            SetChecks()
        End If
    End Sub

    ' Update the Each CheckBox according to the Value represented by _SelectedMonths
    Public Sub SetChecks()
        Dim nLoop As Integer, nMonthControl As CheckBox

        For nLoop = 1 To 12
            nMonthControl = MonthControl(nLoop)
            ' Example: a value of 5 (bits 0 and 2) checks only January and March.
            nMonthControl.Checked = ((_SelectedMonths And (1 << (nLoop - 1))) <> 0)
        Next nLoop
    End Sub

    ' Update the _SelectedMonths value, and from that the Property Value for the User WebControl
    Public Sub StoreCheckValues()
        Dim nLoop As Integer, nMonthControl As CheckBox

        For nLoop = 1 To 12
            nMonthControl = MonthControl(nLoop)
            If nMonthControl.Checked Then
                ' Each pass changes only one bit, so bits above 11 keep their value. Example: a
                ' stored 1 with only March checked becomes 4.
                SelectedMonths = CType((_SelectedMonths Or (1 << (nLoop - 1))), FENRIZA.Excise.Remoting.cAccount.ReturnMonthsEnum)
            Else
                SelectedMonths = CType((_SelectedMonths And Not (1 << (nLoop - 1))), FENRIZA.Excise.Remoting.cAccount.ReturnMonthsEnum)
            End If
        Next nLoop
    End Sub

    ' Represent the Checkbox for each of the months inside a "Function"
    Private ReadOnly Property MonthControl(ByVal nMonthNum As Integer) As CheckBox
        Get
            Select Case nMonthNum
                Case 1
                    Return chkJan
                Case 2
                    Return chkFeb
                Case 3
                    Return chkMar
                Case 4
                    Return chkApr
                Case 5
                    Return chkMay
                Case 6
                    Return chkJun
                Case 7
                    Return chkJul
                Case 8
                    Return chkAug
                Case 9
                    Return chkSep
                Case 10
                    Return chkOct
                Case 11
                    Return chkNov
                Case 12
                    Return chkDec

                ' Stops any call outside the 1–12 range the loops rely on.
                Case Else
                    Throw New ArgumentOutOfRangeException("nMonthNum", nMonthNum, "Invalid Month " & nMonthNum.ToString & " passed to Month Control on the Month Picker User Web Control")
            End Select

        End Get
    End Property

End Class
