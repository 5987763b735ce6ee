// Calls a chart page's JSON page method and draws the [value, label] pairs it returns as plain bars.
function v(id) { return document.getElementById(id).value; }
function grafico(metodo, dados) {
    var x = new XMLHttpRequest();
    x.open('POST', location.pathname + '/' + metodo, true);
    x.setRequestHeader('Content-Type', 'application/json; charset=utf-8');
    x.onload = function () {
        var alvo = document.getElementById('grafico'), r = JSON.parse(x.responseText), max = 0;
        if (x.status != 200) { alvo.textContent = r.Message; return; }
        r.d.forEach(function (p) { max = Math.max(max, Math.abs(p[0])); });
        alvo.innerHTML = '';
        r.d.forEach(function (p) {
            var barra = document.createElement('div');
            barra.textContent = p[1] + ': ' + p[0];
            barra.style.background = '#9bc';
            barra.style.width = (max ? 10 + 90 * Math.abs(p[0]) / max : 10) + '%';
            alvo.appendChild(barra);
        });
    };
    x.send(JSON.stringify(dados));
}
