''' <summary>
''' The text box of the forms: a TextBox that the designer adds to the form's component list and sets
''' with a letter case, a number of decimals and an input type. The forms use only Normal case and Text type,
''' under which it takes the text as typed.
''' </summary>
Public Class TxtBox
    Inherits TextBox

    Public Enum rCase
        Normal
    End Enum

    Public Enum rType
        Text
    End Enum

    Public Property TxtCase As rCase
    Public Property TxtDeci As Integer
    Public Property TxtType As rType

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        container.Add(Me)
    End Sub
End Class
