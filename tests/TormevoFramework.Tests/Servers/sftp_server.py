"""SFTP server on localhost for the file-transfer tests.

Usage: python3 sftp_server.py PORT ROOT USER PASSWORD
Accepts USER/PASSWORD only and serves ROOT as "/". Prints "ready" once it listens.
Needs Debian's python3-asyncssh.
"""
import asyncio
import sys

import asyncssh

port, root, user, password = int(sys.argv[1]), sys.argv[2], sys.argv[3], sys.argv[4]


class Server(asyncssh.SSHServer):
    def password_auth_supported(self):
        return True

    def validate_password(self, username, pw):
        return username == user and pw == password


async def main():
    await asyncssh.listen('localhost', port, server_host_keys=[asyncssh.generate_private_key('ssh-rsa')],
                          server_factory=Server, sftp_factory=lambda chan: asyncssh.SFTPServer(chan, chroot=root))
    print('ready', flush=True)
    await asyncio.Event().wait()


asyncio.run(main())
