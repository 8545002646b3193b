' Stand-in for the third-party date-picker control GarrolioDateTimePicker, which no package registry serves.
' frmMain uses only members that DateTimePicker already has, so the stand-in adds nothing to it.
Public Class GarrolioDateTimePicker
    Inherits System.Windows.Forms.DateTimePicker
End Class
