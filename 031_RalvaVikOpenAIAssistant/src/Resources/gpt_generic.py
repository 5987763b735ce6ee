# Sends the user's message to an OpenAI assistant on a thread (a new one when thread_id is empty),
# waits for the run and leaves the reply in assistant_message and the thread in thread_id.
# OPENAI_BASE_URL points the calls at another server.
import json
import os
import time
import urllib.request

open_api_key = input('OpenAI API key')
assistant_id = input('Assistant id')
thread_id = input('Thread id')
user_input = input('User message')

base_url = os.environ.get('OPENAI_BASE_URL', 'https://api.openai.com/v1').rstrip('/')

def call(method, path, body=None):
    data = None if body is None else json.dumps(body).encode('utf-8')
    headers = {'Authorization': 'Bearer ' + open_api_key, 'Content-Type': 'application/json', 'OpenAI-Beta': 'assistants=v2'}
    with urllib.request.urlopen(urllib.request.Request(base_url + path, data=data, headers=headers, method=method)) as response:
        return json.loads(response.read().decode('utf-8'))

if not thread_id:
    thread_id = call('POST', '/threads', {})['id']
call('POST', '/threads/' + thread_id + '/messages', {'role': 'user', 'content': user_input})
run = call('POST', '/threads/' + thread_id + '/runs', {'assistant_id': assistant_id})
while run['status'] in ('queued', 'in_progress'):
    time.sleep(0.2)
    run = call('GET', '/threads/' + thread_id + '/runs/' + run['id'])
if run['status'] != 'completed':
    raise Exception('Assistant run ended as ' + run['status'])
assistant_message = call('GET', '/threads/' + thread_id + '/messages?order=desc&limit=1')['data'][0]['content'][0]['text']['value']
