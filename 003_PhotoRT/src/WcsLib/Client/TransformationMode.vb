Namespace WcsLib.Client
Public Enum TransformationMode
    Pixel2Sky
    Sky2Pixel
End Enum

End Namespace
