#!/usr/bin/env python3
"""The vendor's FTP server for runs and tests: Debian's pyftpdlib on 127.0.0.1:21 with the logins
bmFitsFTP.vb names (store and download, with its placeholder passwords) and the folders it uses:
store's root holds the program files of 版本更新; download has CustUpload (檔案上傳) and the update
folders AP7_EXE and BK35_EXE. The files live under the folder given, /tmp/apkit-ftp by default."""
import os
import sys

from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import FTPServer

root = sys.argv[1] if len(sys.argv) > 1 else "/tmp/apkit-ftp"
authorizer = DummyAuthorizer()
for user, password, folders in (("store", "<STORE_FTP_PASSWORD>", []),
                                ("download", "<DOWNLOAD_FTP_PASSWORD>", ["CustUpload", "AP7_EXE", "BK35_EXE"])):
    home = os.path.join(root, user)
    for folder in [""] + folders:
        os.makedirs(os.path.join(home, folder), exist_ok=True)
    authorizer.add_user(user, password, home, perm="elradfmw")
FTPHandler.authorizer = authorizer
FTPServer(("127.0.0.1", 21), FTPHandler).serve_forever()
