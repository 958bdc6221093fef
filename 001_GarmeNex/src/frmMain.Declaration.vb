Imports System.Data.SqlClient
Imports System.Threading
Imports System.Data.OleDb
Imports RenleTro
Imports System.Math
Imports RenleTro.RFID
Imports RenleTro.RFID.DalmeLix
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports WIA
Imports RenleTro.DataParser
Imports RenleTro.GarmeNex
Imports WebCam_Capture
Imports System.Net.Mail
Imports RenleTro.GarmeNex.RFIDTagType
Imports RenleTro.RFID.Classes
Imports RenleTro.RFID.NXP

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

End Class
