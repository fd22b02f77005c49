<%@ Control Inherits="IxneTro.Controls.ValviNixTopicMode" %>
