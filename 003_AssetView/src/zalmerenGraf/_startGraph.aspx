<%@ Page Language="VB" AutoEventWireup="false" Inherits="AssetView.StartGraph" %>
