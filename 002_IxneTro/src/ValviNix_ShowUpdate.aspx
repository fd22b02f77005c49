<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNix_ShowUpdate" %>
