<%@ Control Inherits="DotNetNuke.UI.UserControls.LabelControl" %>
<%-- Stand-in for DotNetNuke's label control: shows its resource text (see DotNetNuke/UI.vb). --%>
