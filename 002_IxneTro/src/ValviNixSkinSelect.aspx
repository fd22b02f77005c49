<%@ Page AutoEventWireup="false" Inherits="IxneTro.ValviNixSkinSelect" %>
