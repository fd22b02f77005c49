<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixLogOut" %>
