''' <summary>
''' The colour picker of the gradient dialog: set Color, call ShowDialog, and read Color back when
''' it answers OK.
''' </summary>
Public Class ColorChooser1
    Inherits ColorDialog
End Class
