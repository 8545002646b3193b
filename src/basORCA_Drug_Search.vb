' Module exposing one public parameterless function that returns an Integer.
Option Strict Off
Option Explicit On 

Module basORCA_Drug_Search
    Public Function Get_Sys() As Integer
    End Function
End Module
