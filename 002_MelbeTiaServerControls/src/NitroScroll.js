// NitroScroll client script. For each control id in ScrollList it reads the "name:value;" pairs
// of the hidden field Params_<id> and shows the item panels one at a time in the Container label,
// round and round: every ScrollDelay ms the next item slides up from the bottom (Scroll) and/or
// has its text colour run from the start to the end colour (Fade), in NumFrames steps over
// EffectDelay ms.
function NitroScroll_Start(id)
{
   var box = { panels: [], index: -1 };
   var pairs = GetFormVariable("Params_" + id).split(";");
   for (var i = 0; i < pairs.length; i++)
   {
      var at = pairs[i].indexOf(":");
      if (at < 0)
         continue;
      var name = pairs[i].substring(0, at), value = pairs[i].substring(at + 1);
      if (name == "Panel")
         box.panels.push(value);
      else
         box[name] = value;
   }
   var outer = document.getElementById(id);
   outer.style.position = "relative";
   outer.style.display = "inline-block";
   box.container = document.getElementById(box.Container);
   box.container.style.left = "0px";
   box.container.style.top = "0px";
   box.start = [parseInt(box.StartR), parseInt(box.StartG), parseInt(box.StartB)];
   box.end = [parseInt(box.EndR), parseInt(box.EndG), parseInt(box.EndB)];
   box.frames = Math.max(parseInt(box.NumFrames) || 1, 1);
   NitroScroll_Next(box);
}

function NitroScroll_Next(box)
{
   box.index = (box.index + 1) % box.panels.length;
   box.container.innerHTML = document.getElementById(box.panels[box.index]).innerHTML;
   var effect = box.Fade == "True" || box.Scroll == "True";
   NitroScroll_Frame(box, effect ? 0 : box.frames);
}

function NitroScroll_Frame(box, frame)
{
   var share = frame / box.frames;
   if (box.Scroll == "True")
      box.container.style.top = Math.round((parseInt(box.Height) || 0) * (1 - share)) + "px";
   if (box.Fade == "True")
   {
      var rgb = [];
      for (var i = 0; i < 3; i++)
         rgb.push(Math.round(box.start[i] + (box.end[i] - box.start[i]) * share));
      var colour = "rgb(" + rgb.join(",") + ")";
      box.container.style.color = colour;
      if (box.FadeLinks == "True")
      {
         var links = box.container.getElementsByTagName("a");
         for (var j = 0; j < links.length; j++)
            links[j].style.color = colour;
      }
   }
   if (frame < box.frames)
      setTimeout(function () { NitroScroll_Frame(box, frame + 1); }, parseInt(box.EffectDelay) / box.frames);
   else
      setTimeout(function () { NitroScroll_Next(box); }, parseInt(box.ScrollDelay));
}

function NitroScroll_StartAll()
{
   for (var i = 0; i < ScrollList.length; i++)
      NitroScroll_Start(ScrollList[i]);
}

if (window.addEventListener)
   window.addEventListener("load", NitroScroll_StartAll, false);
else
   window.attachEvent("onload", NitroScroll_StartAll);
