// Stand-in for the mail server smtp.1und1.de that the e-mail transfer sends through (no such
// server can be had here): SMTP on 127.0.0.1, any login accepted, each received mail stored
// whole (with its attachments, as MIME) as FOLDER/<time>-<n>.eml. The served npm package
// smtp-server does the SMTP work.
// node server.js FOLDER [PORT]
'use strict';
const fs = require('fs');
const path = require('path');
const { SMTPServer } = require('smtp-server');

const folder = path.resolve(process.argv[2] || '.');
const port = Number(process.argv[3] || 587);
let count = 0;
fs.mkdirSync(folder, { recursive: true });

new SMTPServer({
  secure: false,
  disabledCommands: ['STARTTLS'],
  allowInsecureAuth: true,
  authOptional: true,
  onAuth(auth, session, callback) {
    callback(null, { user: auth.username });
  },
  onData(stream, session, callback) {
    const file = path.join(folder, `${Date.now()}-${++count}.eml`);
    stream.pipe(fs.createWriteStream(file)).on('finish', () => callback());
  },
}).listen(port, '127.0.0.1', () => console.log(`smtp server on 127.0.0.1:${port} storing into ${folder}`));
