<%@ Page AutoEventWireup="false" Inherits="IxneTro.Index1" %>
