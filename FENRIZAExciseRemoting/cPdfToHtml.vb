' Declares cPdfToHtml as an empty public class with no members.
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZA.SharedRemoting

Public Class cPdfToHtml

End Class
