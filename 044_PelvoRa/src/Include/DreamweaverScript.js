// The MM_* page functions the portal's modules call (LactureList, ClubList, Home01): find an element,
// change one of its properties, show or hide layers, preload images.
function MM_findObj(n, d)
{
	d = d || document;
	return d.getElementById(n) || (d.all && d.all[n]) || (d.forms && d.forms[0] && d.forms[0][n]) || null;
}

function MM_changeProp(objName, x, theProp, theValue, theTag)
{
	var obj = MM_findObj(objName);
	if (obj == null) return;
	var names = theProp.split(".");
	for (var i = 0; i < names.length - 1; i++) obj = obj[names[i]];
	var last = names[names.length - 1];
	if ((last == "top" || last == "left") && /^-?\d+$/.test(theValue)) theValue += "px";
	obj[last] = theValue;
}

// Arguments in threes: element id, (unused), "show" or "hide".
function MM_showHideLayers()
{
	var a = arguments;
	for (var i = 0; i + 2 < a.length; i += 3)
	{
		var obj = MM_findObj(a[i]);
		if (obj != null) obj.style.visibility = (a[i + 2] == "show") ? "visible" : (a[i + 2] == "hide") ? "hidden" : a[i + 2];
	}
}

function MM_preloadImages()
{
	document.MM_p = document.MM_p || [];
	for (var i = 0; i < arguments.length; i++)
	{
		var img = new Image();
		img.src = arguments[i];
		document.MM_p.push(img);
	}
}
