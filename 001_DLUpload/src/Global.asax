<%@ Application Language="VB" Inherits="DLUpload.Global" %>
