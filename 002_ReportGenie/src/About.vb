Public NotInheritable Class About

    ''' <summary>
    ''' Runs once on the form's Load event, before the form is first displayed, so every label and
    ''' the browser content are set before the user sees them. Nothing here reads user input, and
    ''' nothing changes these values after load.
    ''' </summary>
    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set the title of the form.
        Dim ApplicationTitle As String
        ' The title comes from the assembly's Title attribute. When that attribute is empty, the
        ' caption falls back to the assembly name, so an unset title still gives a readable
        ' caption instead of a bare prefix.
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ' GetFileNameWithoutExtension drops any directory part and trailing extension. An
            ' assembly name such as "MyTool.exe" becomes "MyTool", and a plain "MyTool" passes
            ' through unchanged.
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        ' Builds the caption by putting the chosen title after the fixed prefix. For example, the
        ' title "MyTool" gives "About MyTool".
        Me.Text = String.Format("About {0}", ApplicationTitle)
        ' Initialize all of the text displayed on the About Box.
        Me.LblProduct.Text = "Product: " + My.Application.Info.ProductName
        Me.lblVersion.Text = "Version: " + My.Application.Info.Version.ToString
        Me.lblCopyRight.Text = "Copyright: FenbeNo "
        ' DocumentText takes the whole page as one string. The line continuations join the pieces
        ' with & into a single value before assignment, so the browser renders the license from
        ' memory without loading any file or address. Single quotes appear inside the markup
        ' because a double quote would end the Visual Basic string literal.
        Me.WebBrowser1.DocumentText = "<html><head><title>Report Genie License</title></head><body><div><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>You should carefully read the following terms and conditions before registering for a freeware user account. Your use of this software indicates your acceptance of this license agreement. This is a legal agreement (this 'Agreement') between you (either an individual or an entity) and FenbeNo Team ('FenbeNo Team'). This Agreement contains terms and conditions of using a software (hereby called ' REPORT GENIE') for query based reporting. </span>" & _
         "<ol><li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>GRANT OF LICENSE. FenbeNo Team hereby grants you a personal, non-exclusive, non-transferable license to use this Software. This grant of license gives the right to use material created with Report Genie on your computer. You may not decompile, disassemble, or reverse engineer REPORT GENIE, and you may not create derivative works of REPORT GENIE, including (without limitation) for the purpose of obtaining unauthorized access to REPORT GENIE. You agree not to access REPORT GENIE by any means other than through the interface that is provided by FenbeNo Team for use in accessing REPORT GENIE. You are not granted any right, title, or interest in REPORT GENIE except the right to use it in accordance with this Agreement. </span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>REDISTRIBUTION. Redistribution and reselling of REPORT GENIE is NOT allowed. </span </li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif' MODIFICATIONS TO REPORT GENIE. FenbeNo Team reserves the right at any time and from time to time to modify or discontinue, temporarily or permanently, REPORT GENIE (or any part thereof) with or without notice. You agree that FenbeNo Team shall not be liable to you or to any third party for any modification, suspension or discontinuance of the Service. FenbeNo Team has reserves the right to modify this license agreement at any time.</span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>WARRANTY.</span></li>" & _
         "<ul><li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>YOU EXPRESSLY UNDERSTAND AND AGREE THAT: </span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>(a) YOUR USE OF REPORT GENIE IS AT YOUR SOLE RISK. REPORT GENIE IS PROVIDED ON AN 'AS IS' AND 'AS AVAILABLE' BASIS. FenbeNo TEAM EXPRESSLY DISCLAIMS ALL WARRANTIES OF ANY KIND, WHETHER EXPRESS OR IMPLIED, INCLUDING, BUT NOT LIMITED TO THE IMPLIED WARRANTIES OF MERCHANTABILITY, FITNESS FOR A PARTICULAR PURPOSE AND NON-INFRINGEMENT.</span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>(b) FenbeNo TEAM MAKES NO WARRANTY THAT (i) REPORT GENIE WILL MEET YOUR REQUIREMENTS (ii) REPORT GENIE WILL BE UNINTERRUPTED, TIMELY, SECURE, OR ERROR-FREE, (iii) THE RESULTS THAT MAY BE OBTAINED FROM THE USE OF REPORT GENIE WILL BE ACCURATE OR RELIABLE, (iv) THE QUALITY OF ANY PRODUCTS, SERVICES, INFORMATION, OR OTHER MATERIAL PURCHASED OR OBTAINED BY YOU THROUGH REPORT GENIE WILL MEET YOUR EXPECTATIONS, AND (V) ANY ERRORS IN THE SOFTWARE WILL BE CORRECTED. </span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>(c) ANY MATERIAL DOWNLOADED OR OTHERWISE OBTAINED THROUGH THE USE OF REPORT GENIE IS DONE AT YOUR OWN DISCRETION AND RISK AND THAT YOU WILL BE SOLELY RESPONSIBLE FOR ANY DAMAGE TO YOUR COMPUTER SYSTEM OR LOSS OF DATA THAT RESULTS FROM THE DOWNLOAD OF ANY SUCH MATERIAL.</span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>(d) NO ADVICE OR INFORMATION, WHETHER ORAL OR WRITTEN, OBTAINED BY YOU FROM FenbeNoTEAM OR THROUGH OR FROM THE SERVICE SHALL CREATE ANY WARRANTY NOT EXPRESSLY STATED IN THIS USER LICENCE AGREEMENT. </span></li></ul>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>COPYRIGHT. REPORT GENIE are owned by FenbeNo Team and are protected by US copyright law and international treaty provisions. </span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>TERMINATION. The license will terminate immediately without notice from FenbeNo Team if you fail to comply with any provision of this license. You agree that FenbeNo Team, in its sole discretion, may terminate your password, account, use of REPORT GENIE or use of any other FenbeNo service, and remove and discard any Content within your account, for any reason. You agree that any termination of your access to REPORT GENIE under any provision of this license agreement may be effected without prior notice, and acknowledge and agree that FenbeNo Team may immediately deactivate or delete your FenbeNo account and all related information and files in your ACCOUNT and/or bar any further access to such files or REPORT GENIE. Further, you agree that FenbeNo Team shall not be liable to you or any third-party for any termination of your access to the Service. </span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>LIMITATION OF LIABILITY. IN NO EVENT WILL FenbeNo TEAM OR ITS SUPPLIERS BE LIABLE FOR ANY LOST REVENUE, PROFIT, OR FOR DIRECT, SPECIAL, INDIRECT, CONSEQUENTIAL, INCIDENTAL OR PUNITIVE DAMAGES HOW EVER CAUSED AND REGARDLESS OF THEORY OF LIABILITY, ARISING OUT OF THE USE OF OR INABILITY TO USE REPORT GENIE, EVEN IF FenbeNo TEAM HAS BEEN ADVISED OF THE POSSIBILITY OF SUCH DAMAGES. </span></li>" & _
         "<li><span style='font-size: 8pt; color: black; font-family: 'Verdana','sans-serif''>GOVERNING LAW. This agreement is made under, shall be governed by and construed in accordance with, the laws of the court of Canada. </span></li></ol></span></div></body></html>"
    End Sub

    ''' <summary>
    ''' Handles the only button on the dialog.
    ''' </summary>
    Private Sub bntClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bntClose.Click
        ' Close raises the form's normal closing events. If the form was opened with ShowDialog,
        ' this ends the modal loop and returns control to the caller with the dialog result set to
        ' Cancel, since no other result was assigned.
        Me.Close()
    End Sub

End Class
