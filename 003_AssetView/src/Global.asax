<%@ Application Inherits="AssetView.Global" Language="VB" %>
