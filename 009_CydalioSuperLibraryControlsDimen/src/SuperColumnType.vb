''' <summary>
''' Four column content kinds: text, image, or the two combined in either order.
''' </summary>
Public Enum SuperColumnType
    Text
    Image
    TextAndImage
    ImageAndText
End Enum
