<%@ Page Language="VB" AutoEventWireup="false" Inherits="AssetView.default2" %>
<html>
<head>
<title>Valve diagnostics</title>
<script type="text/javascript">
var timer;
function ask(url, done) {
    var x = new XMLHttpRequest();
    x.open('GET', url + '&t=' + new Date().getTime(), true);
    x.onload = function () { done(x.responseText.replace(/\s/g, '')); };
    x.send();
}
function startTest() {
    ask('_startGraph.aspx?TypeGraph=' + document.getElementById('typeGraph').value + '&delay=' + document.getElementById('delay').value +
        '&isHart=<%= Session("isHart") %>', function () { timer = setInterval(poll, 2000); });
}
function poll() {
    ask('isRunning.aspx?', function (state) {
        document.getElementById('state').innerHTML = state;
        document.getElementById('graph').src = '<%= pathImage %>?' + new Date().getTime();
        if (state != 'True') clearInterval(timer);
    });
}
</script>
</head>
<body>
<h3>Device <%= Session("DeviceTAG") %></h3>
<img id="graph" src="<%= pathImage %>" alt="graph" onerror="this.onerror = null; this.src = 'images/default_graph.gif';" /><br />
<select id="typeGraph">
    <option value="1">Characterization</option>
    <option value="2">Step Response</option>
    <option value="3">Valve Signature</option>
    <option value="4">Hysteresis</option>
    <option value="5">Travel Deviation</option>
    <option value="6">Trend</option>
    <option value="7">As Found / As Left</option>
</select>
Delay (s) <input id="delay" type="text" value="0" size="3" />
<input type="button" value="Start" onclick="startTest()" />
State: <span id="state"><%= Session("Thread") %></span>
</body>
</html>
