#!/usr/bin/python3
"""Stand-in for the Dreambox receiver, not the box itself: an FTP server (Debian's
python3-pyftpdlib) on 127.0.0.1:21 and a line-based telnet shell on 127.0.0.1:23 that runs
nothing and only records each command in a log.
Usage: /usr/bin/python3 stubs/dreambox.py [FOLDER]
FOLDER (a new temporary one if left out) gets root/, a fresh copy of stubs/box, served over
FTP as the box's /, and telnet.log."""
import os, shutil, socketserver, sys, tempfile, threading, time
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.filesystems import AbstractedFS
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import FTPServer

USER, PASSWORD = 'root', 'dreambox'
work = sys.argv[1] if len(sys.argv) > 1 else tempfile.mkdtemp(prefix='dreambox.')
root = os.path.join(work, 'root')
log = os.path.join(work, 'telnet.log')
shutil.rmtree(root, ignore_errors=True)
shutil.copytree(os.path.join(os.path.dirname(os.path.abspath(__file__)), 'box'), root)
os.makedirs(os.path.join(root, 'tmp'), exist_ok=True)
open(log, 'w').close()


class NumericFS(AbstractedFS):
    # Numeric owner and group keep the size at columns 34-41 of each LIST line.
    def get_user_by_uid(self, uid):
        return uid

    def get_group_by_gid(self, gid):
        return gid


class BoxFTP(FTPHandler):
    # Serves one command at a time, as the box does: a reply waits while a transfer is open,
    # and the transfer's 226 comes with the replies that waited for it, or alone 0.1 s after
    # the transfer. PPSave reads its replies in that rhythm.
    def __init__(self, *args, **kwargs):
        FTPHandler.__init__(self, *args, **kwargs)
        self.held, self.timer = [], None

    def respond(self, resp, logfun=None):
        dtp = self.data_channel
        if resp.startswith('226 '):
            self.held.insert(0, resp)
        elif self.held or (dtp is not None and dtp.cmd and not dtp._closed):
            self.held.append(resp)
        else:
            return FTPHandler.respond(self, resp)
        if not self.held[0].startswith('226 '):
            return
        if len(self.held) > 1:
            self.flush()
        elif self.timer is None:
            self.timer = self.ioloop.call_later(0.1, self.flush, True)

    def flush(self, timed=False):
        if self.timer is not None and not timed:
            self.timer.cancel()
        self.timer = None
        if self.held and self.connected:
            FTPHandler.respond(self, '\r\n'.join(self.held))
        self.held = []


class Shell(socketserver.StreamRequestHandler):
    def send(self, text):
        self.wfile.write(text.encode())

    def handle(self):
        self.send('dreambox login: ')
        user, logged_in = None, False
        for raw in self.rfile:
            line = raw.decode(errors='replace').strip()
            self.send(line + '\r\n')
            if line.upper() == 'QUIT':
                return
            if logged_in:
                with open(log, 'a') as f:
                    f.write(line + '\n')
                if line == 'reboot':
                    return
            time.sleep(0.1)
            if logged_in:
                self.send('root@dreambox:~# ')
            elif user is None:
                user = line
                self.send('Password: ')
            else:
                logged_in = (user, line) == (USER, PASSWORD)
                user = None
                self.send('root@dreambox:~# ' if logged_in else 'Login incorrect\r\ndreambox login: ')


socketserver.ThreadingTCPServer.allow_reuse_address = True
socketserver.ThreadingTCPServer.daemon_threads = True
telnet = socketserver.ThreadingTCPServer(('127.0.0.1', 23), Shell)
threading.Thread(target=telnet.serve_forever, daemon=True).start()

authorizer = DummyAuthorizer()
authorizer.add_user(USER, PASSWORD, root, perm='elradfmwMT')
BoxFTP.authorizer = authorizer
BoxFTP.abstracted_fs = NumericFS
print('box files: %s\ntelnet log: %s' % (root, log), flush=True)
FTPServer(('127.0.0.1', 21), BoxFTP).serve_forever()
