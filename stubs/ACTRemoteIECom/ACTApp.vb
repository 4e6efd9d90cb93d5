' Stand-in for the CRM's scripting bridge (ACTRemoteIECom.dll), which is not here: KI4Browser
' creates an ACTApp for each tab of a CRM view and hands it to the page's scripts. Nothing here
' calls any of its members, so it has none.
<System.Runtime.InteropServices.ComVisible(True)> Public Class ACTApp
End Class
