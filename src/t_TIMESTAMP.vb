''' <summary>
''' Serializable date and time, with each part held in one byte (0–255).
''' </summary>
<System.Serializable()> _
Public Structure t_TIMESTAMP
  Dim Year As Byte
  Dim Month As Byte
  Dim Day As Byte
  Dim Hour As Byte
  Dim Minute As Byte
  Dim Second As Byte
End Structure
