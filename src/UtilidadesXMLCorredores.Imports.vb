Imports System.Net.NetworkInformation
Imports System.Security.Claims
Imports bd = bdGestionSeltefen
Imports DevExpress.XtraRichEdit.Fields
Imports System.Net.Mail
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraSpreadsheet.Formats.Xlsb
Imports System.Data.OleDb
Imports tsl5.Extensiones
Imports bdGestionSeltefen
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports System.Windows.Markup
Imports GestionSeltefen.UtilidadesXMLCorredores
Imports DevExpress.XtraRichEdit.Model
Imports ProcesosEIAC_V6.EIAC_Size
Imports ProcesosEIAC_V6.Unidades_EIAC
Imports ProcesosEIAC_V6.ConsultasASEM
Imports ProcesosEIAC_V6.EstadosSEM
Imports ProcesosEIAC_V6.ConsultasGR
Imports tsl5
Imports DevExpress.Utils.DoubleClick
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraRichEdit.Commands
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity
Imports System.Globalization.DaylightTime

Partial Public Class UtilidadesXMLCorredores

End Class
