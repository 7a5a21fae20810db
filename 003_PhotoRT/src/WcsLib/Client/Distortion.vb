Namespace WcsLib.Client
''' <summary>
''' Enabled applies the TR1/TR2 distortion coefficients around the WCS transform.
''' </summary>
Public Enum Distortion
    Disabled
    Enabled
End Enum

End Namespace
