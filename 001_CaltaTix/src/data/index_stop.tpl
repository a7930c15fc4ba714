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
<p>Off air since ${offline_date}.</p>
</body>
</html>
