// Stand-in for the vendor's web server (https://update.example/, http://update.example/ and
// http://update.vendor.example/; no such server can be had here): serves the files of one
// folder over HTTPS and HTTP on 127.0.0.1, HTTPS with the test certificate that certs.sh makes
// for update.example (in /var/lib/alretix-test-certs). A missing file answers 404.
// node server.js FOLDER [HTTPS_PORT] [HTTP_PORT]
'use strict';
const https = require('https');
const http = require('http');
const fs = require('fs');
const path = require('path');

const root = path.resolve(process.argv[2] || '.');
const port = Number(process.argv[3] || 443);
const httpPort = Number(process.argv[4] || 80);
const certs = '/var/lib/alretix-test-certs';
const options = {
  key: fs.readFileSync(path.join(certs, 'update.example.key')),
  cert: fs.readFileSync(path.join(certs, 'update.example.crt')),
};

function serve(req, res) {
  const file = path.join(root, decodeURIComponent(new URL(req.url, 'https://update.example').pathname));
  if (!file.startsWith(root + path.sep)) {
    res.writeHead(403).end();
    return;
  }
  fs.readFile(file, (err, data) => {
    if (err) {
      res.writeHead(404).end();
    } else {
      res.writeHead(200, { 'Content-Type': 'application/octet-stream', 'Content-Length': data.length }).end(data);
    }
  });
}

http.createServer(serve).listen(httpPort, '127.0.0.1', () =>
  https.createServer(options, serve).listen(port, '127.0.0.1', () =>
    console.log(`update server on https://127.0.0.1:${port}/ and http://127.0.0.1:${httpPort}/ serving ${root}`)));
