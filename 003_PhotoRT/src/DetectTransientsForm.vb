''' <summary>
''' Declares an empty class; it adds no fields, methods or behavior.
''' </summary>
Public Class DetectTransientsForm

End Class
