''' <summary>
''' Declares the class frmDesign, which adds no members of its own.
''' </summary>
Public Class frmDesign

End Class
