# Sends the chat structure to the Ollama host's /api/chat and leaves the answer in generated_text.
import json
import urllib.request

ollama_host_url = input('Ollama host url')
model = input('Model')
structure_input = input('Chat structure as JSON')

payload = json.loads(structure_input)
payload['model'] = model
payload['stream'] = False
request = urllib.request.Request(ollama_host_url.rstrip('/') + '/api/chat', data=json.dumps(payload).encode('utf-8'), headers={'Content-Type': 'application/json'})
with urllib.request.urlopen(request) as response:
    generated_text = json.loads(response.read().decode('utf-8'))['message']['content']
