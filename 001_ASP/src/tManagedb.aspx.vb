Option Explicit On

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace ASP
Public Partial Class demo_tmanagedb_aspx
      Inherits System.Web.UI.Page
      Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Despite its name, txtName is read as the password by btnSubmit_Click, so it pairs with txtID
    ''' as the login inputs.
    ''' </summary>
    Protected WithEvents txtID As TextBox
    Protected WithEvents txtName As TextBox
    Protected WithEvents btnSubmit As Button
    Protected WithEvents btnReset As Button
    Protected WithEvents lblMessage As Label
    Protected WithEvents txtOldPassW As TextBox
    Protected WithEvents txtNewPassW1 As TextBox
    Protected WithEvents txtNewPassW2 As TextBox
    Protected WithEvents chPassWSubmit As Button
    Protected WithEvents chPassWReset As Button
    Protected WithEvents lblchPMessage As Label
    Protected WithEvents frmLogin As HtmlForm

    Sub btnSubmit_Click(Sender As Object, E As EventArgs)
 
    Dim strID As String
    Dim strPassword As String
   
    ' Both inputs are trimmed first, so a field holding only spaces, such as "   ", becomes "" and
    ' is rejected by the blank check below.
    strID = Trim(txtID.Text)
    strPassword = Trim(txtName.Text)
    If strID = "" Or strPassword = "" Then
          lblMessage.Text = "用户名和密码不能为空"
          Exit Sub
    End If '模拟登录验证功能

    ' The trimmed values must equal one fixed pair of literals; any other pair falls to the error
    ' message.
    If    strID = "user01" And strPassword = "www.demo-vendor.example" Then
    ' Later pages can read the ID and trimmed password under the session keys UserName and
    ' Passport.
    Session("UserName") = strID
    Session("Passport") = strPassword
    '您可以验证用户登录并转向到会员页面
    Response.Redirect ("tAddRecord.aspx")

    Else
    lblMessage.Text = "对不起！您输入的用户名或密码不正确，请重新输入"
    End If

End Sub 

    ''' <summary>
    ''' Only the two inputs are cleared; any text already in lblMessage stays.
    ''' </summary>
    Sub btnReset_Click(Sender As Object, E As EventArgs)

     txtID.Text =""
     txtName.Text=""

    End Sub

    ''' <summary>
    ''' These fields are not trimmed, so entries of only spaces pass the blank check, unlike in the
    ''' login handler.
    ''' </summary>
    Sub chPassWSubmit_Click(Sender As Object, E As EventArgs)
    ' Any blank field, or the two new entries differing, shows the message.
    If txtOldPassW.Text = "" Or txtNewPassW1.Text = "" Or txtNewPassW2.Text = "" Or txtNewPassW1.Text <> txtNewPassW2.Text Then
          lblchPMessage.Text = "用户名和密码不能为空，或新密码不匹配"
          Exit Sub
    End If
    End Sub

    Sub chPassWReset_Click(Sender As Object, E As EventArgs)

     txtOldPassW.Text = ""
     txtNewPassW1.Text = ""
      txtNewPassW2.Text = ""
    End Sub
End Class
End Namespace
