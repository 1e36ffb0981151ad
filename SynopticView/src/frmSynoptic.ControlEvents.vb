Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Threading.Timer
Imports System.Data.SqlClient
Partial Public Class frmSynoptic
    Inherits System.Windows.Forms.Form
#Region "Control Events"

#Region "Toolbar Buttons"

#End Region

#End Region
End Class
