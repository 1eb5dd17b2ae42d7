' Mirrors SNTP settings from a late-bound source object into a list of private elements, keyed by
' their Type text, for either processor 1.4 or 1.7 element lists. Each overload first decides
' which source server slot feeds which output entry. It then adds or overwrites the poll rate and
' the server addresses in place, so the caller's list is changed directly and nothing is returned.
Imports System.Data.Sql
Imports System.Security.Cryptography
Imports Microsoft.SqlServer
Imports SCL_Exporter.SCL_Exporter
Imports System.IO.File
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Web.UI.WebControls
Imports SCL_Exporter.gMsgBox
Imports SCL_Exporter.gPopup
Imports SCL_Exporter.MCL
Imports SCL_Exporter.mclsEquipmentModuleCellLibrary
Imports SCL_Exporter.mclsProcessCellLoader
Imports SCL_Exporter.SCL
Imports SCL_Exporter.SCL_Exporter.SCL_Processor1_4.Interlock
Imports SCL_Exporter.SCL_Exporter.SCL_Processor2_0.Classes


Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

#Region " Methods "

	''' <summary>
	''' Matches Type names without regard to case, so an existing element typed "sntp poll rate" is
	''' overwritten rather than duplicated. sourceSNTP is resolved at run time and must expose
	''' PollRate and an SNTPServers array whose items have an IPAddress.
	''' </summary>
	Private Shared Sub UpdateSNTPPrivateElements(ByVal PrivateElements As List(Of SCL_Processor1_4.tPrivate), ByVal sourceSNTP As Object)

		' Location of External Servers
		Dim SNTPServer1Loc As UInteger = 0
		Dim SNTPServer2Loc As UInteger = 1
		If sourceSNTP.SNTPServers.Length > 1 Then
			If sourceSNTP.SNTPServers(0).IPAddress.Equals("0.0.0.0") AndAlso Not sourceSNTP.SNTPServers(1).IPAddress.Equals("0.0.0.0") Then
				SNTPServer1Loc = 1
				SNTPServer2Loc = 0
			End If
		End If

		' SNTP Poll Rate
		If Not PrivateElements.Any(Function(x) x.Type.Equals("SNTP Poll Rate", StringComparison.InvariantCultureIgnoreCase)) Then
			PrivateElements.Add(New SCL_Processor1_4.tPrivate With {
				.Type = "SNTP Poll Rate",
				.Text = sourceSNTP.PollRate
			})
		Else
			' Any has just confirmed a match exists, so First cannot fail here. If several
			' elements share this Type, only the first one is updated.
			PrivateElements.Where(Function(x) x.Type.Equals("SNTP Poll Rate", StringComparison.InvariantCultureIgnoreCase)).First.Text = sourceSNTP.PollRate
		End If

		' 1st SNTP External Server
		If Not PrivateElements.Any(Function(x) x.Type.Equals("SNTP External Server 1 IP Address", StringComparison.InvariantCultureIgnoreCase)) Then
			PrivateElements.Add(New SCL_Processor1_4.tPrivate With {
				.Type = "SNTP External Server 1 IP Address",
				.Text = sourceSNTP.SNTPServers(SNTPServer1Loc).IPAddress
			})
		Else
			' Index 0 is read even when the array has one entry. SNTPServers therefore needs at
			' least one item, or this lookup throws.
			PrivateElements.Where(Function(x) x.Type.Equals("SNTP External Server 1 IP Address", StringComparison.InvariantCultureIgnoreCase)).First.Text = sourceSNTP.SNTPServers(SNTPServer1Loc).IPAddress
		End If

		' 2nd SNTP External Server
		If sourceSNTP.SNTPServers.Length > 1 Then
			' With a single source server, no server 2 element is added, and any existing one
			' keeps its old address.
			If Not PrivateElements.Any(Function(x) x.Type.Equals("SNTP External Server 2 IP Address", StringComparison.InvariantCultureIgnoreCase)) Then
				PrivateElements.Add(New SCL_Processor1_4.tPrivate With {
					.Type = "SNTP External Server 2 IP Address",
					.Text = sourceSNTP.SNTPServers(SNTPServer2Loc).IPAddress
				})
			Else
				PrivateElements.Where(Function(x) x.Type.Equals("SNTP External Server 2 IP Address", StringComparison.InvariantCultureIgnoreCase)).First.Text = sourceSNTP.SNTPServers(SNTPServer2Loc).IPAddress
			End If
		End If

	End Sub
	''' <summary>
	''' Same steps as the 1.4 overload, applied to the 1.7 element type. Both overloads must be
	''' changed together to keep the exports consistent.
	''' </summary>
	Private Shared Sub UpdateSNTPPrivateElements(ByVal PrivateElements As List(Of SCL_Processor1_7.tPrivate), ByVal sourceSNTP As Object)

		' Location of External Servers
		Dim SNTPServer1Loc As UInteger = 0
		Dim SNTPServer2Loc As UInteger = 1
		If sourceSNTP.SNTPServers.Length > 1 Then
			' The swap rule matches the 1.4 overload: only an unset first entry paired with a set
			' second entry reverses the order.
			If sourceSNTP.SNTPServers(0).IPAddress.Equals("0.0.0.0") AndAlso Not sourceSNTP.SNTPServers(1).IPAddress.Equals("0.0.0.0") Then
				SNTPServer1Loc = 1
				SNTPServer2Loc = 0
			End If
		End If

		' SNTP Poll Rate
		If Not PrivateElements.Any(Function(x) x.Type.Equals("SNTP Poll Rate", StringComparison.InvariantCultureIgnoreCase)) Then
			PrivateElements.Add(New SCL_Processor1_7.tPrivate With {
				.Type = "SNTP Poll Rate",
				.Text = sourceSNTP.PollRate
			})
		Else
			PrivateElements.Where(Function(x) x.Type.Equals("SNTP Poll Rate", StringComparison.InvariantCultureIgnoreCase)).First.Text = sourceSNTP.PollRate
		End If

		' 1st SNTP External Server
		If Not PrivateElements.Any(Function(x) x.Type.Equals("SNTP External Server 1 IP Address", StringComparison.InvariantCultureIgnoreCase)) Then
			PrivateElements.Add(New SCL_Processor1_7.tPrivate With {
				.Type = "SNTP External Server 1 IP Address",
				.Text = sourceSNTP.SNTPServers(SNTPServer1Loc).IPAddress
			})
		Else
			PrivateElements.Where(Function(x) x.Type.Equals("SNTP External Server 1 IP Address", StringComparison.InvariantCultureIgnoreCase)).First.Text = sourceSNTP.SNTPServers(SNTPServer1Loc).IPAddress
		End If

		' 2nd SNTP External Server
		If sourceSNTP.SNTPServers.Length > 1 Then
			If Not PrivateElements.Any(Function(x) x.Type.Equals("SNTP External Server 2 IP Address", StringComparison.InvariantCultureIgnoreCase)) Then
				PrivateElements.Add(New SCL_Processor1_7.tPrivate With {
					.Type = "SNTP External Server 2 IP Address",
					.Text = sourceSNTP.SNTPServers(SNTPServer2Loc).IPAddress
				})
			Else
				' This is reached only when at least two servers exist, so SNTPServer2Loc, which
				' is either 0 or 1, always indexes a valid entry.
				PrivateElements.Where(Function(x) x.Type.Equals("SNTP External Server 2 IP Address", StringComparison.InvariantCultureIgnoreCase)).First.Text = sourceSNTP.SNTPServers(SNTPServer2Loc).IPAddress
			End If
		End If

	End Sub


#End Region ' Methods 

End Class ' frmMain.vb
