<%@ Control Language="VB" CodeBehind="header_html.ascx.vb" Inherits="header_html" %>
<h1>Online Voting</h1>
