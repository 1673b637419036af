<%@ Page AutoEventWireup="false" CodeBehind="FA_DiscountCategoryMarking.aspx.vb" Inherits="FA_DiscountCategoryMarking" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Discount Category Marking</title>
    <style>
        body { font-family: sans-serif; font-size: 14px; }
        .count.active { font-weight: bold; border: 2px solid #333; }
        .Info { color: green; } .Warning { color: #b60; } .Error { color: red; }
        .lookup ul { position: absolute; background: #fff; border: 1px solid #999; margin: 0; padding: 2px 8px; list-style: none; }
        td, th { padding: 2px 6px; }
    </style>
    <script src="Scripts/jquery-1.10.2.min.js"></script>
    <script>
        function SetVisibility(mode) {
            $('#divNoData').toggle(mode == 'N');
            $('#divMain').toggle(mode != 'N');
            $('#spnPending').toggle(mode != 'T');
        }
        function SetActiveButtonClass(id) {
            $('.count').removeClass('active');
            $('#' + id).addClass('active');
        }
        function ShowError(type, text) {
            $('#divMessage').attr('class', type).text(type + ': ' + text).show();
        }
        function SelectAccount(name, code, ctrlId) {
            var box = $('#' + ctrlId);
            box.val(name).closest('tr').find('.accCode').val(code);
            $('.lookup').empty();
        }
        $(document).on('keyup', '.acc', function () {
            var box = this;
            PageMethods.LoadAjax({ Type: 'Account', sFilter: box.value, CtrlId: box.id }, function (html) {
                $(box).siblings('.lookup').html(html);
            });
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
        <asp:UpdateProgress ID="divLoadMessage" runat="server">
            <ProgressTemplate>Loading...</ProgressTemplate>
        </asp:UpdateProgress>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <div id="divMessage" style="display: none"></div>
                <div id="divNoData">No discount categories.</div>
                <div id="divMain">
                    <span id="spnPending">Pending <input type="button" id="btnMarkPending" runat="server" class="count" /></span>
                    Marked <input type="button" id="btnMarked" runat="server" class="count" />
                    Total <input type="button" id="btnTotal" runat="server" class="count" />
                    <p>
                        <input type="text" id="txtSearch" runat="server" />
                        <input type="button" id="btnView" runat="server" value="View" />
                        <input type="button" id="btnClear" runat="server" value="Clear" />
                    </p>
                    <asp:GridView ID="grdMarking" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
                        <Columns>
                            <asp:TemplateField HeaderText="Discount Category">
                                <ItemTemplate>
                                    <%# TrimString(Eval("CDISCAT_DESC"), 30) %>
                                    <input type="hidden" id="hdnDisCatCode" runat="server" value='<%# Eval("NDISCAT_CODE") %>' />
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="Account">
                                <ItemTemplate>
                                    <input type="text" id="txtAccount" runat="server" class="acc" autocomplete="off" value='<%# Eval("CACC_DESC") %>' />
                                    <input type="hidden" id="hdnAccCode" runat="server" class="accCode" value='<%# Eval("NACC_CODE") %>' />
                                    <div class="lookup"></div>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="Marked On">
                                <ItemTemplate><%# DateNULLcheck(Eval("DMARKED_ON")) %></ItemTemplate>
                            </asp:TemplateField>
                        </Columns>
                    </asp:GridView>
                    <input type="button" id="btSave" runat="server" value="Save" />
                    <input type="hidden" id="hdnAttrId" runat="server" />
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
