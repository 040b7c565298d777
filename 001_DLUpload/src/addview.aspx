<%@ Page Language="VB" AutoEventWireup="false" Inherits="DLUpload.frameView" %>
<html>
<head><title>DLUpload</title></head>
<frameset cols="220,*">
  <frame name="menuDLFrame" src="menuraiz.aspx?rootPathroot=<%= Root %>&device=<%= strDevice %>&manuf=<%= strManuf %>">
  <frame name="mainDLFrame" src="manage.aspx?rootPathRoot=<%= Root %>&device=<%= strDevice %>&manufact=<%= strManuf %>">
</frameset>
</html>
