Option Strict On
Option Explicit On


Partial Public Class UploadAttachmentDragAndDrop

    Protected WithEvents lblResult As Global.System.Web.UI.WebControls.Label
End Class
