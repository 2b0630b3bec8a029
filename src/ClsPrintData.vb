' Plain data holder with only auto-implemented properties and no logic. SHAINCD, KOJICD and
' SAGYODAY each appear twice, as a String and as an Integer prefixed "int", so one row carries
' both forms; DENNO exists only as an Integer and every other property only as a String.
Imports System.Runtime.CompilerServices
Imports CKRBASELIBRARY
Imports COMLIBRARY
Imports System.Data.SqlClient

Public Class ClsPrintData
    Public Property intSHAINCD As Integer
    Public Property SHAINCD As String
    Public Property SHAINNM As String
    Public Property intKOJICD As Integer
    Public Property KOJICD As String
    Public Property KOJINM As String
    Public Property intSAGYODAY As Integer
    Public Property SAGYODAY As String
    Public Property SAGYOYOBI As String
    Public Property KYUKBN As String
    Public Property KOSHUCD As String
    Public Property KOSHUNM As String
    Public Property KIJYUN As String
    Public Property ZANGYO As String
    Public Property SHINYA As String
    Public Property SHOKUSHUCD As String
    Public Property SHOKUSHUNM As String
    Public Property BIKO As String
    Public Property DENNO As Integer
    Public Property KBN As String
End Class
