<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="OpenAuthProviders.ascx.vb" Inherits="TerminalHRM.OpenAuthProviders" %>
<asp:ObjectDataSource runat="server" ID="providerSource" TypeName="TerminalHRM.OpenAuthProviders" SelectMethod="GetProviderNames" />
<asp:ListView runat="server" ID="providerDetails" DataSourceID="providerSource">
    <LayoutTemplate><asp:PlaceHolder runat="server" ID="itemPlaceholder" /></LayoutTemplate>
    <ItemTemplate>
        <button type="submit" name="provider" value="<%# Container.DataItem %>"><%# Container.DataItem %></button>
    </ItemTemplate>
    <EmptyDataTemplate>No external authentication services are configured.</EmptyDataTemplate>
</asp:ListView>
