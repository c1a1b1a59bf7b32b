<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.MyPage.UserAvatarManage" %>
<script language="javascript">
<!--
// The avatar being dressed: the server writes the positions, the items with their images and the user's items
// (PickItem) or the default ones (DefaultItems); the chosen item IDs go back in the hidden field as "id;id;...".
var layerName;
var objServerData;
var positionInfo = new Object();
positionInfo.aPosition = new Array();
var aExhibitionItems = new Array();
var aPickedItems = new Object();	// position ID -> item

function Position(id, description, exclusiveCircumference)
{
	this.id = id;
	this.description = description;
	this.exclusiveCircumference = exclusiveCircumference;	// never left empty
	this.aDependedPosition = new Array();	// items that go when this position is emptied
	this.aAction = new Array();
}
Position.prototype.AddAction = function(occurrenceTime, action, targetCircumference, targetPositionId)
{
	this.aAction[this.aAction.length] = { occurrenceTime: occurrenceTime, action: action, targetCircumference: targetCircumference, targetPositionId: targetPositionId };
}

function AvatarItem(id, positionId, cost)
{
	this.id = id;
	this.positionId = positionId;
	this.cost = cost;
	this.aImages = new Array();
}
AvatarItem.prototype.AddImagesInfo = function(layerNum, imageName)
{
	this.aImages[this.aImages.length] = { layerNum: layerNum, imageName: imageName };
}

function FindEmptyPos(a)
{
	return a.length;
}
function FindItem(id)
{
	for (var i = 0; i < aExhibitionItems.length; i++)
		if (aExhibitionItems[i].id == id) return aExhibitionItems[i];
	return null;
}
function FindPosition(id)
{
	for (var i = 0; i < positionInfo.aPosition.length; i++)
		if (positionInfo.aPosition[i].id == id) return positionInfo.aPosition[i];
	return null;
}

function RemoveAt(positionId)
{
	if (!aPickedItems[positionId]) return;
	delete aPickedItems[positionId];
	var position = FindPosition(positionId);
	if (position == null) return;
	for (var i = 0; i < position.aDependedPosition.length; i++)
	{
		var item = FindItem(position.aDependedPosition[i]);
		if (item != null && aPickedItems[item.positionId] == item) RemoveAt(item.positionId);
	}
}

// Puts the item on (taking off what was at its position), or takes it off when it is on already.
function PickItem(id)
{
	var item = FindItem(id);
	if (item == null) return;
	var position = FindPosition(item.positionId);
	if (aPickedItems[item.positionId] == item)
	{
		if (position == null || !position.exclusiveCircumference) RemoveAt(item.positionId);
	}
	else
	{
		if (position != null)
			for (var i = 0; i < position.aAction.length; i++)
				if (position.aAction[i].occurrenceTime == "pick" && position.aAction[i].action == "remove")
					RemoveAt(position.aAction[i].targetPositionId);
		aPickedItems[item.positionId] = item;
	}
	DrawAvatar();
}

function DefaultItems()
{
	if (typeof(aDefaultItemsID) == "undefined") return;
	for (var i = 0; i < aDefaultItemsID.length; i++)
		PickItem(aDefaultItemsID[i]);
}

function DrawAvatar()
{
	var html = "";
	var ids = new Array();
	for (var positionId in aPickedItems)
	{
		var item = aPickedItems[positionId];
		ids[ids.length] = item.id;
		for (var i = 0; i < item.aImages.length; i++)
			html += "<div style='position:absolute; left:0; top:0; z-index:" + item.aImages[i].layerNum + "'><img src='" + item.aImages[i].imageName + "' border=0></div>";
	}
	var layer = document.getElementById(layerName);
	if (layer) layer.innerHTML = html;
	if (objServerData) objServerData.value = ids.join(";");
}

function SetupSlidLayer()
{
	DrawAvatar();
}
//-->
</script>
<table border="0" cellspacing="0" cellpadding="4" width="100%">
<tr>
<td valign="top" width="120">
<div id="slidLayer" style="position:relative; width:100px; height:120px; border:1px solid #83a8d6"></div>
<input type="hidden" id="hiddenSelectedItems" runat="server">
<asp:LinkButton id="lnkbtnSave" runat="server">저장</asp:LinkButton>
</td>
<td valign="top">
<b>옷</b>
<asp:DataList id="datlstSaleAvatar1" runat="server" RepeatColumns="4" RepeatDirection="Horizontal">
<ItemTemplate><a href="javascript:PickItem(<%# DataBinder.Eval(Container.DataItem, "ID") %>)"><img src='<%# DataBinder.Eval(Container.DataItem, "ThumbnailImage") %>' width="50" height="60" border="0"><br><%# DataBinder.Eval(Container.DataItem, "ItemName") %></a> <%# DataBinder.Eval(Container.DataItem, "Cost") %>원</ItemTemplate>
</asp:DataList>
<b>소품</b>
<asp:DataList id="datlstSaleAvatar2" runat="server" RepeatColumns="4" RepeatDirection="Horizontal">
<ItemTemplate><a href="javascript:PickItem(<%# DataBinder.Eval(Container.DataItem, "ID") %>)"><img src='<%# DataBinder.Eval(Container.DataItem, "ThumbnailImage") %>' width="50" height="60" border="0"><br><%# DataBinder.Eval(Container.DataItem, "ItemName") %></a> <%# DataBinder.Eval(Container.DataItem, "Cost") %>원</ItemTemplate>
</asp:DataList>
</td>
</tr>
</table>
