' Declares the OLE IOleCommandTarget COM interface and the structures it exchanges. Managed code
' can use it to query the status of commands on a COM object and to run them.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.HtmlDocument
Imports mshtml


<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("b722bccb-4e68-101b-a2bc-00aa00404770")> _
Public Interface IOleCommandTarget
	''' <summary>
	''' Members follow native vtable order, so reordering them would call the wrong method.
	''' </summary>
	Sub QueryStatus(ByRef pguidCmdGroup As Guid, ByVal cCmds As UInteger, ByRef prgCmds As OLECMD, ByRef pCmdText As OLECMDTEXT)
	Sub Exec(ByRef pguidCmdGroup As Guid, ByVal nCmdId As UInteger, ByVal nCmdExecOpt As UInteger, ByRef pvaIn As Object, ByRef pvaOut As Object)
End Interface

Public Structure OLECMD
	Public cmdID As UInteger
	Public cmdf As UInteger
End Structure

Public Structure OLECMDTEXT
	Public cmdtextf As UInteger
	Public cwActual As UInteger
	Public cwBuf As UInteger
	Public rgwz As Char
End Structure
