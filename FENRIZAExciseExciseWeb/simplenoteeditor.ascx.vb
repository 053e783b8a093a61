' Edits one note tied to a record, identified by the link table, field, ID and note type that the
' host page sets and view state keeps across postbacks. InitNote loads the first matching note
' into the text box and shows its modify time. SaveNote reloads the same set, then updates,
' creates or deletes that note depending on the text. The history image buttons redirect to the
' audit log for the note or, if there is none, for the first rental property found by the link ID.
' NoteEnabled sits in a plain field rather than view state, so it must be set again on every
' request.
Option Compare Text
Option Strict On

Imports System.Web
Imports System.Web.UI
Imports FENRIZALib.Conversion
Imports FENRIZALib.StringUtils

Public Class SimpleNoteEditor
    Inherits ExciseWebControl

    Public Property UseVerticalAlignment As Boolean
        Get
            Return CBoolFromObj(ViewState("UseVerticalAlignment"))
        End Get
        Set(value As Boolean)

            ViewState("UseVerticalAlignment") = value

        End Set
    End Property

    Public Property TextRows As Integer
        Get
            Return txtAdminNotes.Rows
        End Get
        Set(value As Integer)
            txtAdminNotes.Rows = value
        End Set
    End Property

    Public Property CssClass As String
        Get
            Return GetString(htblAdminNotes.Attributes("class"), "")
        End Get
        Set(value As String)
            htblAdminNotes.Attributes("class") = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads only the first button, while the setter keeps both buttons in step.
    ''' </summary>
    Public Property ShowSaveButton As Boolean
        Get
            Return (btnSaveComment.Visible)
        End Get
        Set(value As Boolean)
            btnSaveComment.Visible = value
            btnSaveComment2.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' An unset or empty value reads back as "ADMIN", so assigning "" restores the default type.
    ''' </summary>
    Public Property NoteType As String
        Get
            Dim strReturn As String
            strReturn = GetString(ViewState("NoteType"), "")
            If strReturn = "" Then
                strReturn = "ADMIN"
            End If
            Return strReturn
        End Get
        Set(value As String)
            ViewState("NoteType") = value
        End Set
    End Property

    Public Property NoteLinkTable As String
        Get
            Return GetString(ViewState("NoteLinkTable"), "")
        End Get
        Set(value As String)
            ViewState("NoteLinkTable") = value
        End Set
    End Property
    Public Property NoteLinkID As Integer
        Get
            Return CIntFromObj(ViewState("NoteLinkID"))
        End Get
        Set(value As Integer)
            ViewState("NoteLinkID") = value
        End Set
    End Property

    Public Property NoteLinkField As String
        Get
            Return GetString(ViewState("NoteLinkField"), "")
        End Get
        Set(value As String)
            ViewState("NoteLinkField") = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True on each request because it is not stored in view state.
    ''' </summary>
    Private _NoteEnabled As Boolean = True
    Public Property NoteEnabled As Boolean
        Get
            Return _NoteEnabled
        End Get
        Set(value As Boolean)
            _NoteEnabled = value
        End Set
    End Property

    Public Sub SaveNote()
        ' A zero link ID means no record is linked, so nothing is loaded or written.
        If NoteLinkID = 0 Then Exit Sub
        Dim objDataLayer As Remoting.ExciseDataLayer = DataLayer
        Dim objNotes As New Remoting.cNotes(objDataLayer.DB, objDataLayer.Globals)
        objNotes.LoadByTableID(NoteLinkTable, NoteLinkField, NoteLinkID, NoteType)
        Dim objNote As Remoting.cNote
        ' Only the first matching note is edited, and any further matches are left untouched.
        If objNotes.Count() > 0 Then
            objNote = objNotes.Items(0)
        Else
            ' With no existing note and blank text, the method returns without creating an empty
            ' note.
            If txtAdminNotes.Text.Trim() = "" Then
                objNotes.Dispose()
                Exit Sub
            End If
            objNote = objNotes.CreateNew
            objNote.NoteLinkID = NoteLinkID
            objNote.NoteLinkField = NoteLinkField
            objNote.NoteLinkTable = NoteLinkTable
            objNote.NoteType = NoteType
        End If

        objNote.NoteText = txtAdminNotes.Text
        ' Clearing an existing note's text marks it for deletion before Save. For example,
        ' replacing "paid late" with "  " removes the note instead of storing spaces.
        If objNote.NoteText.Trim() = "" Then
            objNote.Delete(True)
        End If
        objNote.Save()
        objNote.Dispose()
        objNotes.Dispose()

        ' Both labels show the data layer's current time in short form after a save.
        lblTimeStamp.Text = "Saved " & objDataLayer.CurrentDate().ToShortTimeString()
        lblTimeStamp.Visible = True
        lblTimeStamp2.Text = lblTimeStamp.Text
        lblTimeStamp2.Visible = True

    End Sub

    Public Sub InitNote()
        Dim objDataLayer As Remoting.ExciseDataLayer = DataLayer
        Dim objNotes As New Remoting.cNotes(objDataLayer.DB, objDataLayer.Globals)
        objNotes.LoadByTableID(NoteLinkTable, NoteLinkField, NoteLinkID, NoteType)

        ' Exactly one of the top row and the left cell is shown, depending on the layout flag.
        trTopRow.Visible = UseVerticalAlignment
        tdLeftAdmin.Visible = Not UseVerticalAlignment

        If objNotes.Count() > 0 Then
            Dim objNote As Remoting.cNote = objNotes.Items(0)
            txtAdminNotes.Text = objNote.NoteText
            ' The loaded time uses the full ToString form, unlike the short time shown after a
            ' save.
            lblTimeStamp.Text = objNote.ModifyDate.ToString()
            lblTimeStamp.Visible = True
            lblTimeStamp2.Text = objNote.ModifyDate.ToString()
            lblTimeStamp2.Visible = True
        End If
        objNotes.Dispose()
        ' This repeats the check from Page_Load, so the text box stays disabled when InitNote runs
        ' after Load.
        If NoteEnabled = False Then
            txtAdminNotes.Enabled = False
        End If
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Only the imgViewHistory image is toggled here.
        imgViewHistory.Visible = Me.IsEmployee()
        If NoteEnabled = False Then
            txtAdminNotes.Enabled = False
        End If
    End Sub

    Protected Sub btnSaveComment_Click(sender As Object, e As EventArgs) Handles btnSaveComment.Click
        SaveNote()
    End Sub

    Protected Sub imgViewHistory1_Click(sender As Object, e As ImageClickEventArgs) Handles imgViewHistory1.Click, imgViewHistory.Click
        Dim objDataLayer As Remoting.ExciseDataLayer = DataLayer
        Dim objNotes As New Remoting.cNotes(objDataLayer.DB, objDataLayer.Globals)
        objNotes.LoadByTableID(NoteLinkTable, NoteLinkField, NoteLinkID, NoteType)
        If objNotes.Count() > 0 Then
            Dim objNote As Remoting.cNote = objNotes.Items(0)
            ' Passing False to Redirect does not end the response, so the code still disposes the
            ' collection and exits explicitly.
            Response.Redirect("~/admin/viewauditlog.aspx?table=tblNote&rowid=" & objNote.ID.ToString() & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl), False)
            objNotes.Dispose()
            Exit Sub
        End If
        objNotes.Dispose()

        ' The fallback treats NoteLinkID as an account ID whatever the link table is. If no
        ' property is found either, the click does nothing.
        Dim objRentalProps As New Remoting.cRentalProperties(objDataLayer.DB, objDataLayer.Globals)
        objRentalProps.LoadByAccountIDCustom(NoteLinkID)
        If objRentalProps.Count() > 0 Then
            Dim objRentalProp As Remoting.cRentalProperty = objRentalProps.Items(0)
            Response.Redirect("~/admin/viewauditlog.aspx?table=tblRentalProperty&rowid=" & objRentalProp.ID.ToString() & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl), False)
            objRentalProps.Dispose()
            Exit Sub
        End If
        objRentalProps.Dispose()


    End Sub


End Class
