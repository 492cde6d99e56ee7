#!/usr/bin/python3
"""Stand-in for the FTP site that 007_PrimoBackup uploads its copies to: the FTP server of
pyftpdlib (Debian python3-pyftpdlib) with one user, plus two things such sites do and pyftpdlib
refuses: LIST with a wildcard in the file name (LIST Primo*.bak), which the program sends to find
its older copies, and SIZE in ASCII mode (mono asks the size of a copy before deleting it without
switching to binary). Usage: ftpserver.py PORT ROOT USER PASSWORD"""
import fnmatch
import os
import sys
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.filesystems import FilesystemError
from pyftpdlib.handlers import BufferedIteratorProducer, FTPHandler
from pyftpdlib.servers import FTPServer


class Handler(FTPHandler):
    def ftp_LIST(self, path):
        base, pattern = os.path.split(path)
        if not any(c in pattern for c in "*?[") or not self.fs.isdir(base):
            return super().ftp_LIST(path)
        try:
            names = sorted(n for n in self.fs.listdir(base) if fnmatch.fnmatch(n, pattern))
            iterator = self.fs.format_list(base, names)
        except (OSError, FilesystemError) as err:
            self.respond("550 %s." % err)
            return None
        self.push_dtp_data(BufferedIteratorProducer(iterator), isproducer=True, cmd="LIST")
        return path

    def ftp_SIZE(self, path):
        kept, self._current_type = self._current_type, "i"
        try:
            return super().ftp_SIZE(path)
        finally:
            self._current_type = kept


port, root, user, password = int(sys.argv[1]), sys.argv[2], sys.argv[3], sys.argv[4]
os.makedirs(root, exist_ok=True)
auth = DummyAuthorizer()
auth.add_user(user, password, root, perm="elradfmw")
Handler.authorizer = auth
server = FTPServer(("127.0.0.1", port), Handler)
server.serve_forever()
