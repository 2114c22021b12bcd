// Stand-in for the vendor's SFTP server ftp.vendor.example (no such server can be had here):
// SFTP on 127.0.0.1 serving one folder, any user and password accepted. The served npm
// package ssh2 does the SSH work; this file maps the SFTP requests onto the folder.
// node server.js FOLDER [PORT]
'use strict';
const fs = require('fs');
const path = require('path');
const crypto = require('crypto');
const { Server, utils: { sftp: { STATUS_CODE, flagsToString } } } = require('ssh2');

const root = path.resolve(process.argv[2] || '.');
const port = Number(process.argv[3] || 22);
// The host key is made once a machine and kept, as a real server keeps its own: the client
// trusts the key of its first connection (setting SftpHostKey) and refuses any other.
const hostKeyFile = process.env.SFTP_HOST_KEY || '/var/lib/alretix-test-certs/sftp-host-key.pem';
if (!fs.existsSync(hostKeyFile)) {
  fs.mkdirSync(path.dirname(hostKeyFile), { recursive: true });
  fs.writeFileSync(hostKeyFile, crypto.generateKeyPairSync('rsa', {
    modulusLength: 2048,
    privateKeyEncoding: { type: 'pkcs1', format: 'pem' },
    publicKeyEncoding: { type: 'pkcs1', format: 'pem' },
  }).privateKey, { mode: 0o600 });
}
const hostKey = fs.readFileSync(hostKeyFile);

// SFTP paths are taken from the folder's root; nothing outside the folder is reached.
function local(name) {
  const file = path.join(root, path.posix.normalize('/' + name));
  return file.startsWith(root) ? file : root;
}

function attrsOf(stats) {
  return { mode: stats.mode, uid: stats.uid, gid: stats.gid, size: stats.size,
           atime: Math.floor(stats.atimeMs / 1000), mtime: Math.floor(stats.mtimeMs / 1000) };
}

function serve(sftp) {
  const handles = new Map();
  let next = 1;
  const newHandle = (value) => {
    const handle = Buffer.alloc(4);
    handle.writeUInt32BE(next);
    handles.set(next++, value);
    return handle;
  };
  const get = (handle) => handles.get(handle.readUInt32BE(0));
  const fail = (reqid, err) =>
    sftp.status(reqid, err && err.code === 'ENOENT' ? STATUS_CODE.NO_SUCH_FILE : STATUS_CODE.FAILURE, err && err.message);
  const ok = (reqid) => (err) => (err ? fail(reqid, err) : sftp.status(reqid, STATUS_CODE.OK));

  sftp.on('REALPATH', (reqid, name) => {
    const p = path.posix.normalize('/' + name);
    sftp.name(reqid, [{ filename: p, longname: p, attrs: {} }]);
  });
  sftp.on('OPEN', (reqid, filename, flags) => {
    fs.open(local(filename), flagsToString(flags) || 'r', (err, fd) =>
      (err ? fail(reqid, err) : sftp.handle(reqid, newHandle({ fd }))));
  });
  sftp.on('READ', (reqid, handle, offset, length) => {
    const h = get(handle);
    if (!h || h.fd === undefined) return fail(reqid);
    const buffer = Buffer.alloc(length);
    fs.read(h.fd, buffer, 0, length, offset, (err, count) => {
      if (err) fail(reqid, err);
      else if (count === 0) sftp.status(reqid, STATUS_CODE.EOF);
      else sftp.data(reqid, buffer.subarray(0, count));
    });
  });
  sftp.on('WRITE', (reqid, handle, offset, data) => {
    const h = get(handle);
    if (!h || h.fd === undefined) return fail(reqid);
    fs.write(h.fd, data, 0, data.length, offset, ok(reqid));
  });
  sftp.on('FSTAT', (reqid, handle) => {
    const h = get(handle);
    if (!h) return fail(reqid);
    const done = (err, stats) => (err ? fail(reqid, err) : sftp.attrs(reqid, attrsOf(stats)));
    if (h.fd !== undefined) fs.fstat(h.fd, done); else fs.stat(h.dir, done);
  });
  const stat = (reqid, name) =>
    fs.stat(local(name), (err, stats) => (err ? fail(reqid, err) : sftp.attrs(reqid, attrsOf(stats))));
  sftp.on('STAT', stat);
  sftp.on('LSTAT', stat);
  sftp.on('SETSTAT', (reqid) => sftp.status(reqid, STATUS_CODE.OK));
  sftp.on('FSETSTAT', (reqid) => sftp.status(reqid, STATUS_CODE.OK));
  sftp.on('CLOSE', (reqid, handle) => {
    const h = get(handle);
    if (!h) return fail(reqid);
    handles.delete(handle.readUInt32BE(0));
    if (h.fd !== undefined) fs.close(h.fd, ok(reqid)); else sftp.status(reqid, STATUS_CODE.OK);
  });
  sftp.on('OPENDIR', (reqid, name) => {
    fs.readdir(local(name), (err, entries) =>
      (err ? fail(reqid, err) : sftp.handle(reqid, newHandle({ dir: local(name), entries, sent: false }))));
  });
  sftp.on('READDIR', (reqid, handle) => {
    const h = get(handle);
    if (!h || !h.entries) return fail(reqid);
    if (h.sent) return sftp.status(reqid, STATUS_CODE.EOF);
    h.sent = true;
    sftp.name(reqid, h.entries.map((entry) => {
      const stats = fs.statSync(path.join(h.dir, entry));
      return { filename: entry, longname: entry, attrs: attrsOf(stats) };
    }));
  });
  sftp.on('MKDIR', (reqid, name) => fs.mkdir(local(name), ok(reqid)));
  sftp.on('RMDIR', (reqid, name) => fs.rmdir(local(name), ok(reqid)));
  sftp.on('REMOVE', (reqid, name) => fs.unlink(local(name), ok(reqid)));
  sftp.on('RENAME', (reqid, from, to) => fs.rename(local(from), local(to), ok(reqid)));
}

new Server({ hostKeys: [hostKey] }, (client) => {
  client.on('authentication', (ctx) => (ctx.method === 'password' ? ctx.accept() : ctx.reject(['password'])));
  client.on('ready', () => {
    client.on('session', (accept) => {
      accept().on('sftp', (acceptSftp) => serve(acceptSftp()));
    });
  });
  client.on('error', () => {});
}).listen(port, '127.0.0.1', () => console.log(`sftp server on 127.0.0.1:${port} serving ${root}`));
