<%@ Control Inherits="IxneTro.Controls.ValviNixSplitPage" %>
