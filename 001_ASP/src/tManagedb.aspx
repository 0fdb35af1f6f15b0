<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="tManagedb.aspx.vb" Inherits="ASP.demo_tmanagedb_aspx" ClassName="tManagedb" %>

<html xmlns="http://www.w3.org/1999/xhtml" >
<head>
<title>加密维护系统</title>
</head>
<body  onload="frmLogin.txtID.focus()" style="background-color:Gray">
    <form id="frmLogin" runat="server">
    
     <table border="0" cellpadding="2" cellspacing="2" align="center" width="600">
        <tr>
             <td align="center" bgcolor="#313331" colspan="2">        
                 <font color="#ffffff">模拟登录验证</font><br />
                 <%= Now %>
             </td>
  
        </tr>
        <tr height="30">
            <td align ="right" >用户名：</td>
            <td >
                <asp:TextBox id="txtID" runat="server"></asp:TextBox>&nbsp; <span style="color: teal">演示版用户名为：user01</span></td>
        </tr>
        <tr height="30">
            <td align ="right" >密码：</td>
            <td >
                <asp:TextBox id="txtName" runat="server" TextMode="Password"></asp:TextBox>&nbsp; <span style="color: teal">
                    演示版密码为：www.demo-vendor.example</span></td>            
        </tr> 
        <tr height="30">
            <td align ="right" style="text-align: center" colspan="2" >
                <asp:Button id="btnSubmit" runat="server" Text="登录" onClick="btnSubmit_Click" />                
                &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;
                <asp:Button id="btnReset" runat="server" Text="重写" onClick="btnReset_Click" />                
            </td>            
        </tr> 
        <tr>
            <td colspan ="2" align ="center" >
                <asp:Label id="lblMessage" runat="server" backcolor="Linen" Text="请在上面各栏输入您的信息" ForeColor="DarkRed"></asp:Label><br />
                <hr color="#dddddd" width="100%" size="0">
            </td>
        </tr>
        <tr height="30">
            <td align ="right" >旧密码：</td>
            <td >
                <asp:TextBox id="txtOldPassW" runat="server" TextMode="Password"></asp:TextBox></td>
        </tr>
        <tr height="30">
            <td align ="right" >新密码：</td>
            <td ><asp:TextBox id="txtNewPassW1" runat="server" TextMode="Password"></asp:TextBox></td>            
        </tr> 
        <tr height="30">
            <td align ="right" >确认新密码：</td>
            <td ><asp:TextBox id="txtNewPassW2" runat="server" TextMode="Password"></asp:TextBox></td>            
        </tr> 
        <tr height="30">
            <td align ="right" style="text-align: center" colspan="2" >
                <asp:Button id="chPassWSubmit" runat="server" Text="修改密码" Enabled="false" onClick="chPassWSubmit_Click" />                
                &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;
                <asp:Button id="chPassWReset" runat="server" Text="重写" onClick="chPassWReset_Click" />                
            </td>            
        </tr> 
        <tr>
            <td colspan ="2" align ="center" >
                <asp:Label id="lblchPMessage" runat="server" backcolor="Linen" Text="请在上面各栏输入您的信息" ForeColor="DarkRed"></asp:Label><br />
                <hr color="#dddddd" width="100%" size="0">
            </td>
        </tr>
     </table>
    </form>
    
    
</body>
</html>
