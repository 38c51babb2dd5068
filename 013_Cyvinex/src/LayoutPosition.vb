''' <summary>
''' Nine grid positions row by row (TopLeft zero to BottomRight eight), then All at nine.
''' </summary>
Public Enum LayoutPosition
    TopLeft
    TopCenter
    TopRight
    MiddleLeft
    MiddleCenter
    MiddleRight
    BottomLeft
    BottomCenter
    BottomRight
    All
End Enum
