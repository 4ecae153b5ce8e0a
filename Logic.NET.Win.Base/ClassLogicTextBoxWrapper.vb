''' <summary>
''' Text box wrapper whose whole behaviour comes unchanged from LogicClassControlBase.
''' </summary>
Public Class ClassLogicTextBoxWrapper
    Inherits LogicClassControlBase
End Class
