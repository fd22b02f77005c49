<%@ Control Inherits="IxneTro.Controls.ValviNixSplitPage2" %>
