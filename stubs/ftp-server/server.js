// Stand-in for the vendor's FTP server ftp.vendor.example (no such server can be had here): FTP
// on 127.0.0.1 serving one folder, anonymous and any other login accepted, passive data ports
// 30000-30100 on 127.0.0.1. The served npm package ftp-srv does the FTP work.
// node server.js FOLDER [PORT]
'use strict';
const path = require('path');
const { FtpSrv } = require('ftp-srv');

const root = path.resolve(process.argv[2] || '.');
const port = Number(process.argv[3] || 21);
const server = new FtpSrv({
  url: `ftp://127.0.0.1:${port}`,
  pasv_url: '127.0.0.1',
  pasv_min: 30000,
  pasv_max: 30100,
  anonymous: true,
  log: { info() {}, debug() {}, trace() {}, warn() {}, error() {}, child() { return this; } },
});
server.on('login', (data, resolve) => resolve({ root }));
server.listen().then(() => console.log(`ftp server on 127.0.0.1:${port} serving ${root}`));
