<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" MasterPageFile="~/editor/builder/mp_popup.master" Inherits="editor_phone_params_contacts" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">

<asp:HiddenField id="hid_SchemeGUID" runat="server" />
<asp:HiddenField id="hid_AlphaIndex" runat="server" />
<asp:HiddenField id="hid_AccountGUID" runat="server" />

            <telerik:RadTabStrip ID="rTabStrip" runat="server">
                <Tabs>
                    <telerik:RadTab Text="Groups" PageViewID="rPageViewID_Groups"></telerik:RadTab>
                    <telerik:RadTab Text="Contacts" PageViewID="rPageViewID_Contacts"></telerik:RadTab>
                </Tabs>
            </telerik:RadTabStrip>

            <table cellpadding="0" cellspacing="0" style="height:20px;width:100%;border-bottom:2px solid #808080;">
                <tr>
                    <td align="left" valign="bottom">

                        <table cellpadding="0" cellspacing="0" >
                            <tr>
                                <td style="padding-right:2px;">

                                    <table id="tbl_export" runat="server" cellpadding="0" cellspacing="0" >
                                        <tr>
                                            <td style="padding-right:4px">
                                                <asp:Label ID="lbl_exportFormat" runat="server"></asp:Label>
                                            </td>
                                            <td style="padding-right:4px">
                                                <asp:DropDownList ID="dd_exportFormat" runat="server"></asp:DropDownList>
                                            </td>
                                            <td>
                                                <asp:ImageButton ID="btn_export" runat="server"></asp:ImageButton>
                                            </td>
                                        </tr>
                                    </table>
                                    <table id="tbl_import" runat="server" cellpadding="0" cellspacing="0">
                                        <tr>
                                            <td style="padding-right:4px">
                                                <asp:Label ID="lbl_file" runat="server"></asp:Label>
                                            </td>
                                            <td style="padding-right:4px">
                                                <asp:FileUpload ID="file_import" runat="server"></asp:FileUpload>
                                            </td>
                                            <td style="padding-right:4px">
                                                <asp:CheckBox ID="cBox_overwrite" runat="server"></asp:CheckBox>
                                            </td>
                                            <td style="padding-right:4px">
                                                <asp:Label ID="lbl_importFormat" runat="server"></asp:Label>
                                            </td>
                                            <td style="padding-right:4px">
                                                <asp:DropDownList ID="dd_importFormat" runat="server"></asp:DropDownList>
                                            </td>
                                            <td>
                                                <asp:ImageButton ID="btn_import" runat="server"></asp:ImageButton>
                                            </td>
                                        </tr>
                                    </table>
                                </td>
                                <td style="padding-right:4px"><asp:Image id="img_export" runat="server" /></td>
                                <td style="padding-right:4px"><asp:Image id="img_import" runat="server" /></td>
                            </tr>
                        </table>
                    </td>
                </tr>
            </table>

        </td>
    </tr>
    <tr>
        <td>
            <telerik:RadMultiPage ID="rMultiPage" runat="server">
                <telerik:RadPageView ID="rPageViewID_Groups" runat="server">
                    <telerik:RadGrid ID="gGrid" runat="server"></telerik:RadGrid>
                </telerik:RadPageView>
                <telerik:RadPageView ID="rPageViewID_Contacts" runat="server">
                    <table cellpadding="5" cellspacing="0" class="filterBox">
                        <tr>
                            <td><asp:Label ID="lbl_filter" runat="server"></asp:Label></td>
                            <td><asp:DropDownList ID="dd_filter" runat="server"></asp:DropDownList></td>
                            <td><asp:TextBox ID="tBox_filter" runat="server"></asp:TextBox></td>
                            <td><asp:Label ID="lbl_filterGroup" runat="server"></asp:Label></td>
                            <td><asp:DropDownList ID="dd_filterGroup" runat="server"></asp:DropDownList></td>
                            <td><asp:ImageButton ID="btn_setFilter" runat="server"></asp:ImageButton></td>
                            <td><asp:ImageButton ID="btn_clearFilter" runat="server"></asp:ImageButton></td>
                        </tr>
                    </table>
                    <telerik:RadGrid ID="cGrid" runat="server"></telerik:RadGrid>
                </telerik:RadPageView>
            </telerik:RadMultiPage>
        </td>
    </tr>
</table>

</asp:Content>
