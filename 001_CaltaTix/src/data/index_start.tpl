<!DOCTYPE html>
<html>
<head>
<meta charset="utf-8">
<title>${title}</title>
<meta name="keywords" content="${keywords}">
<meta name="description" content="${description}">
</head>
<body>
<h1>${title}</h1>
<p><img src="${usr_img}" alt="${title}"></p>
<p>${description}</p>
<p>On air since ${online_date}: images ${img_bw} Kbps, audio ${mp3_bw} Kbps, total ${tot_bw} Kbps.</p>
<p>Tune in with the tuner: <a href="GarveNex_Setup.msi">GarveNex_Setup.msi</a>.</p>
</body>
</html>
